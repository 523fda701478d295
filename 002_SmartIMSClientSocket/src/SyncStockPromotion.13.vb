' Removes local promotion range-discount plan rows whose IDs no longer appear in the schedule
' tables passed in, using one method on the SmartSync-derived sync class. Each block reads every
' ID from one database table and looks each ID up in the matching in-memory DataTable with
' DataTable.Select. Any ID with no match is deleted by a synchronous wait on an asynchronous
' non-query. The child tables (range, batch, day, member) are handled before the plan table, and
' the member-group table is handled last and only when both recorded module versions qualify. All
' errors collect in the shared erscMaster list instead of stopping the run.
Imports SmartAccLibrary
Imports System.Data.SqlClient
Imports System.Math
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Data
Imports RemObjects.DataAbstract.Instance
Imports DevExpress.XtraGrid.Scrolling
Imports RemObjects.SDK
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrintingLinks
Imports SmartIMSClientSocket.SmartCommand

Partial Public Class SyncStockPromotion
    Inherits SmartSync
    ''' <summary>
    ''' Reconciles each local table against one passed-in DataTable: dtSchPromoRange,
    ''' dtSchPromoMBatch, dtSchPromoDay, dtSchPromoM, dtSchPlan and dtSchMemGrp in that order. If a
    ''' passed table is empty, every local row of its database table is deleted; for example, an
    ''' empty dtSchPromoDay with 40 local day rows gives 40 deletes. The progress bar restarts for
    ''' each table, so it shows progress within the current table, not across the whole run.
    ''' </summary>
    Private Sub DeleteRangeDiscPlan(ByRef erscMaster As SmartAccErrMsgList, _
                               ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                               ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable,
                               ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoMBatch As DataTable,
                               ByVal dtSchPromoRange As DataTable, ByVal dtSchStock As DataTable,
                               ByVal dtSchMemGrp As DataTable)
        '----------------AcPromotionRangeDiscPlanSchRange------------------------
        Dim csl As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcPromotionRangeDiscPlanSchRangeID From AcPromotionRangeDiscPlanSchRange")
        ' Read failures are added to erscMaster; the loop below then walks whatever rows the
        ' returned table holds.
        Dim dt13 As DataTable = csl.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the row count, so one step per row fills the bar; with zero rows the
        ' loop does not run and the bar stays at 0.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt13.Rows.Count)

        For Each dr13 As DataRow In dt13.Rows
            ' DoEvents lets the UI repaint and handle input between rows, because this loop and
            ' the blocking deletes run on the calling thread.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
            ' GenerateScript with False turns this parameterised text into a filter expression for
            ' DataTable.Select rather than an SQL statement. The #s placeholder form is the same
            ' one the delete command uses.
            Dim csccon01 As SmartCommand = New SmartCommand("AcPromotionRangeDiscPlanSchRangeID=@AcPromotionRangeDiscPlanSchRangeID#s")
            csccon01.SetParameter("AcPromotionRangeDiscPlanSchRangeID", dr13("AcPromotionRangeDiscPlanSchRangeID").ToString)
            ' A zero-length result means the ID is absent from the passed-in schedule table, so
            ' the local row is stale and gets deleted; any match keeps it.
            If dtSchPromoRange.Select(csccon01.GenerateScript(csccon01.SQL, False)).Length = 0 Then
                Dim csl2 As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlanSchRange Where AcPromotionRangeDiscPlanSchRangeID=@AcPromotionRangeDiscPlanSchRangeID#s")
                csl2.SetParameter("AcPromotionRangeDiscPlanSchRangeID", dr13("AcPromotionRangeDiscPlanSchRangeID").ToString)
                Dim cer As SmartAccErrMsgList = New SmartAccErrMsgList()
                ' Waiting on .Result blocks until the delete finishes, so deletes run strictly one
                ' after another and in row order.
                cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(csl2.GenerateScript(csl2.SQL)).Result
                ' A failed delete is recorded and the loop continues, so one bad row does not stop
                ' the remaining deletes.
                If cer.Count > 0 Then
                    erscMaster.Add(cer.Text)
                End If
            End If
        Next
        '-----------------AcPromotionRangeDiscPlanSchPromoMBatch---------------------
        Dim csl01 As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcPromotionRangeDiscPlanSchPromoMBatchID From AcPromotionRangeDiscPlanSchPromoMBatch")
        ' Same select, compare and delete pattern as above, applied to the batch table against
        ' dtSchPromoMBatch.
        Dim dt12 As DataTable = csl01.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt12.Rows.Count)

        For Each dr12 As DataRow In dt12.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
            Dim csccon01 As SmartCommand = New SmartCommand("AcPromotionRangeDiscPlanSchPromoMBatchID=@AcPromotionRangeDiscPlanSchPromoMBatchID#s")
            csccon01.SetParameter("AcPromotionRangeDiscPlanSchPromoMBatchID", dr12("AcPromotionRangeDiscPlanSchPromoMBatchID").ToString)
            ' Batch IDs are checked only against dtSchPromoMBatch; a batch row is not kept just
            ' because its parent promo row still exists.
            If dtSchPromoMBatch.Select(csccon01.GenerateScript(csccon01.SQL, False)).Length = 0 Then
                Dim csl2 As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlanSchPromoMBatch Where AcPromotionRangeDiscPlanSchPromoMBatchID=@AcPromotionRangeDiscPlanSchPromoMBatchID#s")
                csl2.SetParameter("AcPromotionRangeDiscPlanSchPromoMBatchID", dr12("AcPromotionRangeDiscPlanSchPromoMBatchID").ToString)
                Dim cer As SmartAccErrMsgList = New SmartAccErrMsgList()
                cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(csl2.GenerateScript(csl2.SQL)).Result
                If cer.Count > 0 Then
                    erscMaster.Add(cer.Text)
                End If
            End If
        Next
        '-----------------AcPromotionRangeDiscPlanSchPromoDay---------------------
        Dim csl22 As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcPromotionRangeDiscPlanSchPromoDayID From AcPromotionRangeDiscPlanSchPromoDay")
        ' Day rows are reconciled against dtSchPromoDay before the PromoM table is processed.
        Dim dt11 As DataTable = csl22.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt11.Rows.Count)

        For Each dr11 As DataRow In dt11.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
            Dim csccon As SmartCommand = New SmartCommand("AcPromotionRangeDiscPlanSchPromoDayID=@AcPromotionRangeDiscPlanSchPromoDayID#s")
            csccon.SetParameter("AcPromotionRangeDiscPlanSchPromoDayID", dr11("AcPromotionRangeDiscPlanSchPromoDayID").ToString)
            If dtSchPromoDay.Select(csccon.GenerateScript(csccon.SQL, False)).Length = 0 Then
                Dim csl2 As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlanSchPromoDay Where AcPromotionRangeDiscPlanSchPromoDayID=@AcPromotionRangeDiscPlanSchPromoDayID#s")
                csl2.SetParameter("AcPromotionRangeDiscPlanSchPromoDayID", dr11("AcPromotionRangeDiscPlanSchPromoDayID").ToString)
                Dim cer As SmartAccErrMsgList = New SmartAccErrMsgList()
                cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(csl2.GenerateScript(csl2.SQL)).Result
                If cer.Count > 0 Then
                    erscMaster.Add(cer.Text)
                End If
            End If
        Next
        '--------------AcPromotionRangeDiscPlanSchPromoM-----------------------------------
        Dim csl2x As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcPromotionRangeDiscPlanSchPromoMID From AcPromotionRangeDiscPlanSchPromoM")
        ' PromoM rows are handled after the range, batch and day tables, so those tables have
        ' already been reconciled when a PromoM row is removed.
        Dim dt10 As DataTable = csl2x.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt10.Rows.Count)

        For Each dr10 As DataRow In dt10.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
            Dim csccon As SmartCommand = New SmartCommand("AcPromotionRangeDiscPlanSchPromoMID=@AcPromotionRangeDiscPlanSchPromoMID#s")
            csccon.SetParameter("AcPromotionRangeDiscPlanSchPromoMID", dr10("AcPromotionRangeDiscPlanSchPromoMID").ToString)
            If dtSchPromoM.Select(csccon.GenerateScript(csccon.SQL, False)).Length = 0 Then
                Dim csl2 As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlanSchPromoM Where AcPromotionRangeDiscPlanSchPromoMID=@AcPromotionRangeDiscPlanSchPromoMID#s")
                csl2.SetParameter("AcPromotionRangeDiscPlanSchPromoMID", dr10("AcPromotionRangeDiscPlanSchPromoMID").ToString)
                Dim cer As SmartAccErrMsgList = New SmartAccErrMsgList()
                cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(csl2.GenerateScript(csl2.SQL)).Result
                If cer.Count > 0 Then
                    erscMaster.Add(cer.Text)
                End If
            End If
        Next
        '=============AcPromotionRangeDiscPlan==================================================
        Dim css As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcPromotionRangeDiscPlanID From AcPromotionRangeDiscPlan")
        ' The plan table comes after its schedule child tables, and each plan delete below also
        ' clears its location rows first.
        Dim dt6 As DataTable = css.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt6.Rows.Count)

        For Each dr6 As DataRow In dt6.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
            Dim csccon As SmartCommand = New SmartCommand("AcPromotionRangeDiscPlanID=@AcPromotionRangeDiscPlanID#s")
            csccon.SetParameter("AcPromotionRangeDiscPlanID", dr6("AcPromotionRangeDiscPlanID").ToString)
            ' Only plans missing from dtSchPlan are removed, and for each one both statements
            ' below run in order.
            If dtSchPlan.Select(csccon.GenerateScript(csccon.SQL, False)).Length = 0 Then
                Dim cer As SmartAccErrMsgList = New SmartAccErrMsgList()
                ' Location rows are deleted by plan ID before the plan itself, so the plan row is
                ' never removed while its location rows remain.
                Dim cslLocation As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlanLocationAs Where AcPromotionRangeDiscPlanID=@AcPromotionRangeDiscPlanID#s")
                cslLocation.SetParameter("AcPromotionRangeDiscPlanID", dr6("AcPromotionRangeDiscPlanID").ToString)
                cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(cslLocation.GenerateScript(cslLocation.SQL)).Result
                If cer.Count > 0 Then
                    erscMaster.Add(cer.Text)
                End If

                ' The plan delete still runs if the location delete reported an error; both errors
                ' then end up in erscMaster.
                Dim csl1 As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlan Where AcPromotionRangeDiscPlanID=@AcPromotionRangeDiscPlanID#s")
                csl1.SetParameter("AcPromotionRangeDiscPlanID", dr6("AcPromotionRangeDiscPlanID").ToString)
                ' cer is reassigned here, so the check below sees only the plan delete's result,
                ' not the earlier location result.
                cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(csl1.GenerateScript(csl1.SQL)).Result
                If cer.Count > 0 Then
                    erscMaster.Add(cer.Text)
                End If
            End If
        Next
        'AcPromotionRangeDiscPlanSchMemGrp ------------------------------------------------------------------------------------------------
        If SmartUpdaterInfo.Instance().POSVersion >= "2023.3 Build 0000" AndAlso SmartUpdaterInfo.Instance().DynaModVersion >= "2023.3 Build 0000" Then
            Dim scmSchedule As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcPromotionRangeDiscPlanSchMemGrpID From AcPromotionRangeDiscPlanSchMemGrp")
            Dim dtSchedule As DataTable = scmSchedule.ExecuteDataTable(erscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchedule.Rows.Count)

            For Each dr As DataRow In dtSchedule.Rows
                ' The progress bar is reset again for this last table, so after the run it
                ' reflects only the member-group pass when this block executes.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
                Dim sccSchItem As SmartCommand = New SmartCommand("AcPromotionRangeDiscPlanSchMemGrpID=@AcPromotionRangeDiscPlanSchMemGrpID#s")
                sccSchItem.SetParameter("AcPromotionRangeDiscPlanSchMemGrpID", dr("AcPromotionRangeDiscPlanSchMemGrpID").ToString)
                ' Same rule as the other tables: member-group IDs absent from dtSchMemGrp are
                ' treated as stale and deleted.
                If dtSchMemGrp.Select(sccSchItem.GenerateScript(sccSchItem.SQL, False)).Length = 0 Then
                    Dim sclSchDelete As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcPromotionRangeDiscPlanSchMemGrp Where AcPromotionRangeDiscPlanSchMemGrpID=@AcPromotionRangeDiscPlanSchMemGrpID#s")
                    sclSchDelete.SetParameter("AcPromotionRangeDiscPlanSchMemGrpID", dr("AcPromotionRangeDiscPlanSchMemGrpID").ToString)
                    Dim cer As SmartAccErrMsgList = New SmartAccErrMsgList()
                    ' Blocks until the delete finishes; any errors are copied into erscMaster
                    ' below, keeping the method's single error channel.
                    cer = SmartSQLClient.Instance().ExecuteNonQueryAsync(sclSchDelete.GenerateScript(sclSchDelete.SQL)).Result
                    If cer.Count > 0 Then
                        erscMaster.Add(cer.Text)
                    End If
                End If
            Next
        End If
    End Sub
End Class
