' Removes local promotion-plan and buy-and-free plan rows whose IDs no longer appear in the
' DataTables passed in. For each table, the code reads its ID column from the database, looks up
' each ID in the matching received table with DataTable.Select, and issues a keyed Delete when no
' row matches. Both methods walk the tables in a fixed order: batch rows, day rows, master rows,
' then plan rows. For a plan, its location rows are deleted before the plan row. Failed deletes do
' not stop the run; their message text is added to the shared ByRef error list. The single
' progress bar is reset and re-ranged for each table, so it shows progress through the table
' currently being scanned.
Imports System.IO.Compression
Imports Atp.FileSystem
Imports Atp.FileSystem.LocalFileSystem
Imports DevExpress.Utils.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports UltimateZip

Partial Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' Works through seven local tables, and each pass has the same shape: select all local IDs,
    ''' then keep or delete each one depending on whether it is in the received table. For example,
    ''' if the local batch IDs are A, B and C and dtSchPromoMBatch holds A and C, only B is deleted.
    ''' Scheduled tables are checked only against their Sch DataTable and ad hoc tables only against
    ''' their Adh one. The stock tables passed in are not consulted here.
    ''' </summary>
    Private Sub DeletePromotionPlan(ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoMBatch As DataTable, ByVal dtSchStock As DataTable, ByVal dtAdhPromoM As DataTable, ByVal dtAdhPromoDay As DataTable, ByVal dtAdhPromoMBatch As DataTable, ByVal dtAdhStock As DataTable, ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As ProgressBarControl)
        ' Reads every local batch ID, not a filtered subset, so any row missing from the received
        ' data is a candidate for deletion.
        Dim objSchBatch As New SmartSQLClientCommand("Select AcPromotionPlanSchPromoMBatchID From AcPromotionPlanSchPromoMBatch")
        Dim dt As DataTable = objSchBatch.ExecuteDataTable(erscMaster)


        ' Sets the position to zero before setting the maximum, so a position left over from a
        ' longer previous table never exceeds the new range. The maximum equals the row count, so
        ' each row advances the bar by exactly one step.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        ' If the local table is empty, this loop does nothing and the bar stays at zero with a
        ' maximum of zero.
        For Each drow As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pumps the message queue on every row so the form keeps repainting and responding
            ' while the loop blocks on each delete.
            System.Windows.Forms.Application.DoEvents()

            ' Builds the condition as a SmartCommand only to render it, with the parameter filled
            ' in, into filter text for DataTable.Select below. It is not sent to the database.
            Dim sCom As New SmartCommand("AcPromotionPlanSchPromoMBatchID=@AcPromotionPlanSchPromoMBatchID#s")
            sCom.SetParameter("AcPromotionPlanSchPromoMBatchID", drow("AcPromotionPlanSchPromoMBatchID").ToString)

            ' Matches against the in-memory received table. Several matching rows count the same
            ' as one; only an empty result leads to a delete.
            Dim drReceived As DataRow() = dtSchPromoMBatch.Select(sCom.GenerateScript(sCom.SQL, False))

            ' An ID that is found is left untouched. Rows that exist only in the received table
            ' are never inserted here.
            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanSchPromoMBatch Where AcPromotionPlanSchPromoMBatchID=@AcPromotionPlanSchPromoMBatchID#s")

                oCom.SetParameter("AcPromotionPlanSchPromoMBatchID", drow("AcPromotionPlanSchPromoMBatchID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                ' Calling .Result blocks until the delete finishes, so each delete completes
                ' before the next row is checked and the bar advances in step with the work.
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                ' A failing delete only adds its text to erscMaster; the loop carries on with the
                ' next ID, so one bad row does not stop the prune.
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next
        ' The ad hoc batch IDs get the same check, against dtAdhPromoMBatch, with the bar reset
        ' for this table.
        Dim objAdhBatch As New SmartSQLClientCommand("Select AcPromotionPlanAdhPromoMBatchID From AcPromotionPlanAdhPromoMBatch")
        Dim dtr As DataTable = objAdhBatch.ExecuteDataTable(erscMaster)


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtr.Rows.Count)

        For Each drow As DataRow In dtr.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPlanAdhPromoMBatchID=@AcPromotionPlanAdhPromoMBatchID#s")
            sCom.SetParameter("AcPromotionPlanAdhPromoMBatchID", drow("AcPromotionPlanAdhPromoMBatchID").ToString)

            Dim drReceived As DataRow() = dtAdhPromoMBatch.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanAdhPromoMBatch Where AcPromotionPlanAdhPromoMBatchID=@AcPromotionPlanAdhPromoMBatchID#s")

                oCom.SetParameter("AcPromotionPlanAdhPromoMBatchID", drow("AcPromotionPlanAdhPromoMBatchID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Day rows are pruned after both batch tables and before the master tables. The same order
        ' holds for the ad hoc day table below.
        Dim objSchDay As New SmartSQLClientCommand("Select AcPromotionPlanSchPromoDayID From AcPromotionPlanSchPromoDay")
        Dim dtn As DataTable = objSchDay.ExecuteDataTable(erscMaster)


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtn.Rows.Count)

        For Each drow As DataRow In dtn.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPlanSchPromoDayID=@AcPromotionPlanSchPromoDayID#s")
            sCom.SetParameter("AcPromotionPlanSchPromoDayID", drow("AcPromotionPlanSchPromoDayID").ToString)

            Dim drReceived As DataRow() = dtSchPromoDay.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanSchPromoDay Where AcPromotionPlanSchPromoDayID=@AcPromotionPlanSchPromoDayID#s")

                oCom.SetParameter("AcPromotionPlanSchPromoDayID", drow("AcPromotionPlanSchPromoDayID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Ad hoc day IDs are checked only against dtAdhPromoDay, not the scheduled day table.
        Dim objAdhDay As New SmartSQLClientCommand("Select AcPromotionPlanAdhPromoDayID From AcPromotionPlanAdhPromoDay")
        Dim dt10 As DataTable = objAdhDay.ExecuteDataTable(erscMaster)


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt10.Rows.Count)

        For Each drow As DataRow In dt10.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPlanAdhPromoDayID=@AcPromotionPlanAdhPromoDayID#s")
            sCom.SetParameter("AcPromotionPlanAdhPromoDayID", drow("AcPromotionPlanAdhPromoDayID").ToString)

            Dim drReceived As DataRow() = dtAdhPromoDay.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanAdhPromoDay Where AcPromotionPlanAdhPromoDayID=@AcPromotionPlanAdhPromoDayID#s")

                oCom.SetParameter("AcPromotionPlanAdhPromoDayID", drow("AcPromotionPlanAdhPromoDayID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Master rows come after their batch and day tables have been pruned, so by this point
        ' those tables hold only IDs that were present in the received data.
        Dim objSchM As New SmartSQLClientCommand("Select AcPromotionPlanSchPromoMID From AcPromotionPlanSchPromoM")
        Dim dt1 As DataTable = objSchM.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt1.Rows.Count)

        For Each drow As DataRow In dt1.Rows

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPlanSchPromoMID=@AcPromotionPlanSchPromoMID#s")
            sCom.SetParameter("AcPromotionPlanSchPromoMID", drow("AcPromotionPlanSchPromoMID").ToString)

            Dim drReceived As DataRow() = dtSchPromoM.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanSchPromoM Where AcPromotionPlanSchPromoMID=@AcPromotionPlanSchPromoMID#s")
                oCom.SetParameter("AcPromotionPlanSchPromoMID", drow("AcPromotionPlanSchPromoMID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Ad hoc master IDs are checked against dtAdhPromoM, mirroring the scheduled pass above.
        Dim objAdhM As New SmartSQLClientCommand("Select AcPromotionPlanAdhPromoMID From AcPromotionPlanAdhPromoM")
        Dim dt11 As DataTable = objAdhM.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt11.Rows.Count)

        For Each drow As DataRow In dt11.Rows

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPlanAdhPromoMID=@AcPromotionPlanAdhPromoMID#s")
            sCom.SetParameter("AcPromotionPlanAdhPromoMID", drow("AcPromotionPlanAdhPromoMID").ToString)

            Dim drReceived As DataRow() = dtAdhPromoM.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanAdhPromoM Where AcPromotionPlanAdhPromoMID=@AcPromotionPlanAdhPromoMID#s")
                oCom.SetParameter("AcPromotionPlanAdhPromoMID", drow("AcPromotionPlanAdhPromoMID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Plan IDs are the last level. A missing plan costs two deletes, location rows then the
        ' plan row, both keyed by the same AcPromotionPlanID.
        Dim objPlan As New SmartSQLClientCommand("Select AcPromotionPlanID From AcPromotionPlan")
        Dim dtm As DataTable = objPlan.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtm.Rows.Count)

        For Each drow As DataRow In dtm.Rows

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPlanID=@AcPromotionPlanID#s")
            sCom.SetParameter("AcPromotionPlanID", drow("AcPromotionPlanID").ToString)

            ' Presence is decided by dtSchPlan alone, so a plan listed there is kept, and so are
            ' its location rows.
            Dim drReceived As DataRow() = dtSchPlan.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim erscLine As New SmartAccErrMsgList
                ' Location rows are removed first, so no location row is left holding the ID of a
                ' plan that has just been deleted.
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionPlanLocationAs Where AcPromotionPlanID=@AcPromotionPlanID#s")
                oCom.SetParameter("AcPromotionPlanID", drow("AcPromotionPlanID").ToString)

                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If

                ' This runs even if the location delete reported errors. erscLine is replaced by
                ' this call's result, so the check below sees only this delete's messages.
                oCom = New SmartSQLClientCommand("Delete From AcPromotionPlan Where AcPromotionPlanID=@AcPromotionPlanID#s")
                oCom.SetParameter("AcPromotionPlanID", drow("AcPromotionPlanID").ToString)

                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                ' This checks the message list from the plan delete. The location delete's list
                ' was reported above.
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Same prune-by-absence pattern as DeletePromotionPlan, applied to the buy-and-free tables in
    ''' the order batch, day, master, plan. There is no ad hoc set. A member-group table is added
    ''' when both version checks at the end pass. Note that the error list comes first in the
    ''' parameter order here, unlike the other method.
    ''' </summary>
    Private Sub DeleteBuyNFree(ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoMBatch As DataTable, ByVal dtSchStock As DataTable, ByVal dtSchMemGrp As DataTable)
        ' Reads every local buy-and-free batch ID. Each one is checked against dtSchPromoMBatch,
        ' which the caller passes separately from the promotion-plan tables.
        Dim objBatch As New SmartSQLClientCommand("Select AcPromotionBuyAndFreePlanSchPromoMBatchID From AcPromotionBuyAndFreePlanSchPromoMBatch")
        Dim dtr As DataTable = objBatch.ExecuteDataTable(erscMaster)


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtr.Rows.Count)

        For Each drow As DataRow In dtr.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionBuyAndFreePlanSchPromoMBatchID=@AcPromotionBuyAndFreePlanSchPromoMBatchID#s")
            sCom.SetParameter("AcPromotionBuyAndFreePlanSchPromoMBatchID", drow("AcPromotionBuyAndFreePlanSchPromoMBatchID").ToString)

            Dim drReceived As DataRow() = dtSchPromoMBatch.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionBuyAndFreePlanSchPromoMBatch Where AcPromotionBuyAndFreePlanSchPromoMBatchID=@AcPromotionBuyAndFreePlanSchPromoMBatchID#s")

                oCom.SetParameter("AcPromotionBuyAndFreePlanSchPromoMBatchID", drow("AcPromotionBuyAndFreePlanSchPromoMBatchID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                ' This pass calls the synchronous ExecuteNonQuery directly instead of the Async
                ' variant with .Result. Both return the message list checked just below.
                erscLine = SmartSQLClient.Instance().ExecuteNonQuery(oCom.GenerateScript(oCom.SQL))
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next
        ' Day rows are pruned after the batch rows and before the master rows, with the bar reset
        ' to this table's row count.
        Dim objDay As New SmartSQLClientCommand("Select AcPromotionBuyAndFreePlanSchPromoDayID From AcPromotionBuyAndFreePlanSchPromoDay")
        Dim dt As DataTable = objDay.ExecuteDataTable(erscMaster)


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each drow As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionBuyAndFreePlanSchPromoDayID=@AcPromotionBuyAndFreePlanSchPromoDayID#s")
            sCom.SetParameter("AcPromotionBuyAndFreePlanSchPromoDayID", drow("AcPromotionBuyAndFreePlanSchPromoDayID").ToString)

            Dim drReceived As DataRow() = dtSchPromoDay.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionBuyAndFreePlanSchPromoDay Where AcPromotionBuyAndFreePlanSchPromoDayID=@AcPromotionBuyAndFreePlanSchPromoDayID#s")

                oCom.SetParameter("AcPromotionBuyAndFreePlanSchPromoDayID", drow("AcPromotionBuyAndFreePlanSchPromoDayID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next
        ' Master IDs are checked against dtSchPromoM. Rows already pruned from the batch and day
        ' tables above are not re-read here.
        Dim objSchM As New SmartSQLClientCommand("Select AcPromotionBuyAndFreePlanSchPromoMID From AcPromotionBuyAndFreePlanSchPromoM")
        Dim dt1 As DataTable = objSchM.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt1.Rows.Count)

        For Each drow As DataRow In dt1.Rows

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionBuyAndFreePlanSchPromoMID=@AcPromotionBuyAndFreePlanSchPromoMID#s")
            sCom.SetParameter("AcPromotionBuyAndFreePlanSchPromoMID", drow("AcPromotionBuyAndFreePlanSchPromoMID").ToString)

            Dim drReceived As DataRow() = dtSchPromoM.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionBuyAndFreePlanSchPromoM Where AcPromotionBuyAndFreePlanSchPromoMID=@AcPromotionBuyAndFreePlanSchPromoMID#s")
                oCom.SetParameter("AcPromotionBuyAndFreePlanSchPromoMID", drow("AcPromotionBuyAndFreePlanSchPromoMID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' The plan level is pruned last, with location rows deleted before the plan row, as in the
        ' promotion-plan method.
        Dim objPlan As New SmartSQLClientCommand("Select AcPromotionBuyAndFreePlanID From AcPromotionBuyAndFreePlan")
        Dim dtm As DataTable = objPlan.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtm.Rows.Count)

        For Each drow As DataRow In dtm.Rows

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionBuyAndFreePlanID=@AcPromotionBuyAndFreePlanID#s")
            sCom.SetParameter("AcPromotionBuyAndFreePlanID", drow("AcPromotionBuyAndFreePlanID").ToString)

            ' A plan is kept whenever dtSchPlan contains its ID. The same table also decides
            ' whether the location rows below are deleted.
            Dim drReceived As DataRow() = dtSchPlan.Select(sCom.GenerateScript(sCom.SQL, False))

            If drReceived.Length = 0 Then
                Dim erscLine As New SmartAccErrMsgList
                ' The location delete is not checked before moving on. The plan delete below runs
                ' even if this one reported errors, and both sets of messages are added to
                ' erscMaster.
                Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionBuyAndFreePlanLocationAs Where AcPromotionBuyAndFreePlanID=@AcPromotionBuyAndFreePlanID#s")
                oCom.SetParameter("AcPromotionBuyAndFreePlanID", drow("AcPromotionBuyAndFreePlanID").ToString)

                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If

                oCom = New SmartSQLClientCommand("Delete From AcPromotionBuyAndFreePlan Where AcPromotionBuyAndFreePlanID=@AcPromotionBuyAndFreePlanID#s")
                oCom.SetParameter("AcPromotionBuyAndFreePlanID", drow("AcPromotionBuyAndFreePlanID").ToString)

                erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If

            End If
        Next

        ' Both version values are compared as strings, character by character. For example,
        ' "2025.1 Build 0000" passes because at the fourth character '5' is greater than '4'. When
        ' either check fails, the member-group table is neither read nor pruned, and the bar keeps
        ' the range from the plan pass.
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0000" AndAlso SmartUpdaterInfo.Instance().DynaModVersion >= "2024.4 Build 0000" Then
            Dim objSchMemGrp As New SmartSQLClientCommand("Select AcPromotionBuyAndFreePlanSchMemGrpID From AcPromotionBuyAndFreePlanSchMemGrp")
            Dim dte As DataTable = objSchMemGrp.ExecuteDataTable(erscMaster)


            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dte.Rows.Count)

            For Each drow As DataRow In dte.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim sCom As New SmartCommand("AcPromotionBuyAndFreePlanSchMemGrpID=@AcPromotionBuyAndFreePlanSchMemGrpID#s")
                sCom.SetParameter("AcPromotionBuyAndFreePlanSchMemGrpID", drow("AcPromotionBuyAndFreePlanSchMemGrpID").ToString)

                ' Member-group IDs are kept when dtSchMemGrp holds them; every other local
                ' member-group row is deleted, and any errors are collected in the same list.
                Dim drReceived As DataRow() = dtSchMemGrp.Select(sCom.GenerateScript(sCom.SQL, False))

                If drReceived.Length = 0 Then
                    Dim oCom As New SmartSQLClientCommand("Delete From AcPromotionBuyAndFreePlanSchMemGrp Where AcPromotionBuyAndFreePlanSchMemGrpID=@AcPromotionBuyAndFreePlanSchMemGrpID#s")

                    oCom.SetParameter("AcPromotionBuyAndFreePlanSchMemGrpID", drow("AcPromotionBuyAndFreePlanSchMemGrpID").ToString)

                    Dim erscLine As New SmartAccErrMsgList
                    erscLine = SmartSQLClient.Instance().ExecuteNonQueryAsync(oCom.GenerateScript(oCom.SQL)).Result()
                    If erscLine.Count > 0 Then
                        erscMaster.Add(erscLine.Text)
                    End If
                End If
            Next
        End If
    End Sub
End Class
