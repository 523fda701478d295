' Removes database rows of the member group plan tables whose IDs no longer appear in the matching
' DataTables the caller passes in, and moves POS server rows between stored procedures and the
' AcClientSocketPOSServer table. DeleteMemberGroupPlan runs eleven passes: one Sch and one Adh
' pass for each of five detail kinds, then one for the plan table. Each pass reads every ID from
' the database, looks it up in the caller's table and deletes the IDs that are absent. The upload
' method reads rows through one procedure, sends each row to an insert procedure and then clears
' that socket's IsNew flag. The download method fetches rows for the POS counter location and
' inserts them with IsNew set to N, or empties AcClientSocketPOSServer when none come back. All
' three restart the shared progress bar at zero with a new maximum before each loop and report
' database errors by adding text to the ByRef error list.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' Every pass here has the same shape: select all IDs of one table, look each one up in its
    ''' matching DataTable parameter, and delete it when the lookup finds nothing. For example, if
    ''' the database holds IDs A, B and C and dtSchStockGroup holds A and C, the bar gets maximum 3,
    ''' the lookup for B returns an empty array, and only B is deleted. IDs that exist only in the
    ''' caller's tables are never inserted, so this method only removes rows. Errors from each
    ''' delete are appended to erscMaster as text, and the loop carries on with the next ID.
    ''' </summary>
    Private Sub DeleteMemberGroupPlan(ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoMBatch As DataTable, ByVal dtSchMemGrp As DataTable, ByVal dtSchStockGroup As DataTable, ByVal dtAdhPromoM As DataTable, ByVal dtAdhPromoDay As DataTable, ByVal dtAdhPromoMBatch As DataTable, ByVal dtAdhMemGrp As DataTable, ByVal dtAdhStockGroup As DataTable, ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl)
        Dim dtSchStockGroupSever As DataTable
        ' Only the ID column of the whole table is read. If the matching caller table has no rows,
        ' every lookup fails and every row of this table is deleted.
        Dim sqlString As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanSchStockGroupID From AcPromotionMemberGroupPlanSchStockGroup")
        dtSchStockGroupSever = sqlString.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar restarts for each pass. An empty result sets the maximum to 0, and the loop body
        ' never runs.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchStockGroupSever.Rows.Count)


        For Each drow As DataRow In dtSchStockGroupSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            ' DoEvents runs the form's message loop so the bar can repaint between rows. Other
            ' pending UI events can also run here, in the middle of a pass.
            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanSchStockGroupID=@AcPromotionMemberGroupPlanSchStockGroupID#s")
            ' The ID is bound as text through ToString, so the in-memory match is made on the
            ' string form of the value.
            commandSender.SetParameter("AcPromotionMemberGroupPlanSchStockGroupID", drow("AcPromotionMemberGroupPlanSchStockGroupID").ToString)
            ' GenerateScript with False turns the parameterised condition into a filter string.
            ' DataTable.Select then applies that filter to the caller's in-memory rows.
            Dim dRowSender() = dtSchStockGroup.Select(commandSender.GenerateScript(commandSender.SQL, False))
            ' Only an empty match leads to a delete. Several local rows with the same ID still
            ' count as a match and keep the database row.
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanSchStockGroup Where AcPromotionMemberGroupPlanSchStockGroupID=@AcPromotionMemberGroupPlanSchStockGroupID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanSchStockGroupID", drow("AcPromotionMemberGroupPlanSchStockGroupID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                ' Reading .Result waits for the delete to finish. Deletes therefore run one at a
                ' time, in the order the select returned the IDs, and each result is checked
                ' before the next row.
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    ' The returned list's Text is added to erscMaster as a single entry.
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtAdhStockGroupSever As DataTable
        Dim sqlString1 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanAdhStockGroupID From AcPromotionMemberGroupPlanAdhStockGroup")
        ' This pass works the same way on the Adh stock group table, checked against
        ' dtAdhStockGroup.
        dtAdhStockGroupSever = sqlString1.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum is replaced with this table's row count, so the bar shows progress for this
        ' pass only.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhStockGroupSever.Rows.Count)


        For Each drow As DataRow In dtAdhStockGroupSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            ' Same message-loop step as in the first pass.
            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanAdhStockGroupID=@AcPromotionMemberGroupPlanAdhStockGroupID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanAdhStockGroupID", drow("AcPromotionMemberGroupPlanAdhStockGroupID").ToString)
            ' The lookup runs against dtAdhStockGroup, not the Sch table used above.
            Dim dRowSender() = dtAdhStockGroup.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanAdhStockGroup Where AcPromotionMemberGroupPlanAdhStockGroupID=@AcPromotionMemberGroupPlanAdhStockGroupID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanAdhStockGroupID", drow("AcPromotionMemberGroupPlanAdhStockGroupID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtSchMemGrpSever As DataTable
        Dim sqlString2 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanSchMemGrpID From AcPromotionMemberGroupPlanSchMemGrp")
        ' The member group passes compare the Sch table with dtSchMemGrp and, below, the Adh table
        ' with dtAdhMemGrp.
        dtSchMemGrpSever = sqlString2.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchMemGrpSever.Rows.Count)


        For Each drow As DataRow In dtSchMemGrpSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanSchMemGrpID=@AcPromotionMemberGroupPlanSchMemGrpID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanSchMemGrpID", drow("AcPromotionMemberGroupPlanSchMemGrpID").ToString)
            ' A missing ID in dtSchMemGrp leads to a delete of just that one row, keyed by its own
            ' ID.
            Dim dRowSender() = dtSchMemGrp.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanSchMemGrp Where AcPromotionMemberGroupPlanSchMemGrpID=@AcPromotionMemberGroupPlanSchMemGrpID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanSchMemGrpID", drow("AcPromotionMemberGroupPlanSchMemGrpID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtAdhMemGrpSever As DataTable
        Dim sqlString3 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanAdhMemGrpID From AcPromotionMemberGroupPlanAdhMemGrp")
        ' Same pattern for the Adh member group table.
        dtAdhMemGrpSever = sqlString3.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhMemGrpSever.Rows.Count)


        For Each drow As DataRow In dtAdhMemGrpSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanAdhMemGrpID=@AcPromotionMemberGroupPlanAdhMemGrpID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanAdhMemGrpID", drow("AcPromotionMemberGroupPlanAdhMemGrpID").ToString)
            ' Matched against dtAdhMemGrp.
            Dim dRowSender() = dtAdhMemGrp.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanAdhMemGrp Where AcPromotionMemberGroupPlanAdhMemGrpID=@AcPromotionMemberGroupPlanAdhMemGrpID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanAdhMemGrpID", drow("AcPromotionMemberGroupPlanAdhMemGrpID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtSchPromoMBatchSever As DataTable
        Dim sqlString4 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanSchPromoMBatchID From AcPromotionMemberGroupPlanSchPromoMBatch")
        ' The batch passes compare the Sch and Adh PromoMBatch tables with dtSchPromoMBatch and
        ' dtAdhPromoMBatch.
        dtSchPromoMBatchSever = sqlString4.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMBatchSever.Rows.Count)


        For Each drow As DataRow In dtSchPromoMBatchSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanSchPromoMBatchID=@AcPromotionMemberGroupPlanSchPromoMBatchID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanSchPromoMBatchID", drow("AcPromotionMemberGroupPlanSchPromoMBatchID").ToString)
            ' Only rows whose ID is absent from dtSchPromoMBatch are removed.
            Dim dRowSender() = dtSchPromoMBatch.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanSchPromoMBatch Where AcPromotionMemberGroupPlanSchPromoMBatchID=@AcPromotionMemberGroupPlanSchPromoMBatchID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanSchPromoMBatchID", drow("AcPromotionMemberGroupPlanSchPromoMBatchID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtAdhPromoMBatchSever As DataTable
        Dim sqlString5 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanAdhPromoMBatchID From AcPromotionMemberGroupPlanAdhPromoMBatch")
        ' Same pattern for the Adh batch table.
        dtAdhPromoMBatchSever = sqlString5.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoMBatchSever.Rows.Count)


        For Each drow As DataRow In dtAdhPromoMBatchSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanAdhPromoMBatchID=@AcPromotionMemberGroupPlanAdhPromoMBatchID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanAdhPromoMBatchID", drow("AcPromotionMemberGroupPlanAdhPromoMBatchID").ToString)
            ' Matched against dtAdhPromoMBatch.
            Dim dRowSender() = dtAdhPromoMBatch.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanAdhPromoMBatch Where AcPromotionMemberGroupPlanAdhPromoMBatchID=@AcPromotionMemberGroupPlanAdhPromoMBatchID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoMBatchID", drow("AcPromotionMemberGroupPlanAdhPromoMBatchID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtSchPromoDaySever As DataTable
        Dim sqlString6 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanSchPromoDayID From AcPromotionMemberGroupPlanSchPromoDay")
        ' The day passes compare the PromoDay tables with dtSchPromoDay and dtAdhPromoDay.
        dtSchPromoDaySever = sqlString6.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoDaySever.Rows.Count)


        For Each drow As DataRow In dtSchPromoDaySever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanSchPromoDayID=@AcPromotionMemberGroupPlanSchPromoDayID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanSchPromoDayID", drow("AcPromotionMemberGroupPlanSchPromoDayID").ToString)
            ' Only rows whose ID is absent from dtSchPromoDay are removed.
            Dim dRowSender() = dtSchPromoDay.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanSchPromoDay Where AcPromotionMemberGroupPlanSchPromoDayID=@AcPromotionMemberGroupPlanSchPromoDayID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanSchPromoDayID", drow("AcPromotionMemberGroupPlanSchPromoDayID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtAdhPromoDaySever As DataTable
        Dim sqlString7 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanAdhPromoDayID From AcPromotionMemberGroupPlanAdhPromoDay")
        ' Same pattern for the Adh day table.
        dtAdhPromoDaySever = sqlString7.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoDaySever.Rows.Count)


        For Each drow As DataRow In dtAdhPromoDaySever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanAdhPromoDayID=@AcPromotionMemberGroupPlanAdhPromoDayID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanAdhPromoDayID", drow("AcPromotionMemberGroupPlanAdhPromoDayID").ToString)
            ' Matched against dtAdhPromoDay.
            Dim dRowSender() = dtAdhPromoDay.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanAdhPromoDay Where AcPromotionMemberGroupPlanAdhPromoDayID=@AcPromotionMemberGroupPlanAdhPromoDayID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoDayID", drow("AcPromotionMemberGroupPlanAdhPromoDayID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtSchPromoMSever As DataTable
        Dim sqlString8 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanSchPromoMID From AcPromotionMemberGroupPlanSchPromoM")
        ' The PromoM passes come after the stock group, member group, batch and day passes, and
        ' compare with dtSchPromoM and dtAdhPromoM.
        dtSchPromoMSever = sqlString8.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMSever.Rows.Count)


        For Each drow As DataRow In dtSchPromoMSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanSchPromoMID=@AcPromotionMemberGroupPlanSchPromoMID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanSchPromoMID", drow("AcPromotionMemberGroupPlanSchPromoMID").ToString)
            ' Only rows whose ID is absent from dtSchPromoM are removed.
            Dim dRowSender() = dtSchPromoM.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanSchPromoM Where AcPromotionMemberGroupPlanSchPromoMID=@AcPromotionMemberGroupPlanSchPromoMID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanSchPromoMID", drow("AcPromotionMemberGroupPlanSchPromoMID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtAdhPromoMSever As DataTable
        Dim sqlString9 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanAdhPromoMID From AcPromotionMemberGroupPlanAdhPromoM")
        ' Same pattern for the Adh PromoM table.
        dtAdhPromoMSever = sqlString9.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoMSever.Rows.Count)


        For Each drow As DataRow In dtAdhPromoMSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanAdhPromoMID=@AcPromotionMemberGroupPlanAdhPromoMID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanAdhPromoMID", drow("AcPromotionMemberGroupPlanAdhPromoMID").ToString)
            ' Matched against dtAdhPromoM.
            Dim dRowSender() = dtAdhPromoM.Select(commandSender.GenerateScript(commandSender.SQL, False))
            If dRowSender.Length = 0 Then
                Dim sqlCmd As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanAdhPromoM Where AcPromotionMemberGroupPlanAdhPromoMID=@AcPromotionMemberGroupPlanAdhPromoMID#s")
                sqlCmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoMID", drow("AcPromotionMemberGroupPlanAdhPromoMID").ToString)
                Dim eRscMsg As New SmartAccErrMsgList
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd.GenerateScript(sqlCmd.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next

        Dim dtSchPlanSever As DataTable
        Dim sqlString10 As New SmartSQLClientCommand("Select AcPromotionMemberGroupPlanID From AcPromotionMemberGroupPlan")
        ' The plan pass runs last. It reads AcPromotionMemberGroupPlan and compares it only with
        ' dtSchPlan; the plan table has no Adh pass.
        dtSchPlanSever = sqlString10.ExecuteDataTable(erscMaster)

        'Update progress bar maximum
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPlanSever.Rows.Count)


        For Each drow As DataRow In dtSchPlanSever.Rows
            'Update progress bar postion & Application.DoEvents
            'Step 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            System.Windows.Forms.Application.DoEvents()

            'Step 2
            Dim commandSender As New SmartCommand("AcPromotionMemberGroupPlanID=@AcPromotionMemberGroupPlanID#s")
            commandSender.SetParameter("AcPromotionMemberGroupPlanID", drow("AcPromotionMemberGroupPlanID").ToString)
            Dim dRowSender() = dtSchPlan.Select(commandSender.GenerateScript(commandSender.SQL, False))
            ' A missing plan ID triggers two deletes in a fixed order. The LocationAs rows keyed
            ' by that plan ID go first, then the plan row, so no LocationAs row is left holding a
            ' plan ID that was just removed.
            If dRowSender.Length = 0 Then
                Dim eRscMsg As New SmartAccErrMsgList
                'Step 2.2
                Dim sqlCmd1 As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlanLocationAs Where AcPromotionMemberGroupPlanID=@AcPromotionMemberGroupPlanID#s")
                sqlCmd1.SetParameter("AcPromotionMemberGroupPlanID", drow("AcPromotionMemberGroupPlanID").ToString)
                ' A failure here is logged, but the plan delete below still runs.
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd1.GenerateScript(sqlCmd1.SQL)).Result
                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If

                'Step 2.3
                Dim sqlCmd2 As New SmartSQLClientCommand("Delete From AcPromotionMemberGroupPlan Where AcPromotionMemberGroupPlanID=@AcPromotionMemberGroupPlanID#s")
                sqlCmd2.SetParameter("AcPromotionMemberGroupPlanID", drow("AcPromotionMemberGroupPlanID").ToString)
                ' eRscMsg is reassigned here, so the check below reports only the plan delete. The
                ' LocationAs result was already logged above.
                eRscMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd2.GenerateScript(sqlCmd2.SQL)).Result

                If eRscMsg.Count > 0 Then
                    erscMaster.Add(eRscMsg.Text)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads the rows to upload with one stored procedure, then for each row runs the insert
    ''' procedure and marks that socket's rows as no longer new. Any exception ends the whole pass
    ''' and only its message is added to eRscMaster, so rows after the failing one are not sent.
    ''' </summary>
    Private Sub DoUploadMemberGroupLimitedQtyPOSServer(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Try
            ' Step 1.1
            Dim dTableAcPromotionMemberGroupLimitedQtyPOSServer As DataTable
            ' The select procedure takes no parameters, so its own logic decides which rows are
            ' uploaded.
            Dim sqlStr As New SmartSQLClientCommand("EXEC pfSyncAcPromotionMemberGroupPlanUploadPOSServerSelect")
            dTableAcPromotionMemberGroupLimitedQtyPOSServer = sqlStr.ExecuteDataTable(eRscMaster)

            'Update progress bar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum is set before the count check, so with no rows the bar has maximum 0.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dTableAcPromotionMemberGroupLimitedQtyPOSServer.Rows.Count)

            If dTableAcPromotionMemberGroupLimitedQtyPOSServer.Rows.Count > 0 Then

                For Each drow As DataRow In dTableAcPromotionMemberGroupLimitedQtyPOSServer.Rows
                    'Update progress bar postion & Application.DoEvents
                    'Step 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                    System.Windows.Forms.Application.DoEvents()

                    ' Step 1.2
                    Dim commandSender As New SmartCommand("EXEC pfSyncAcPromotionMemberGroupPlanUploadPOSServerInsert @IsPOSServer#s, @POSDatabaseInstance#s, @POSDatabaseName#s, @POSDatabaseUserName#s, @POSDatabasePassword#s,@AcClientSocketID#s,@AcLocationID#s ")
                    commandSender.SetParameter("IsPOSServer", drow("IsPOSServer").ToString)
                    commandSender.SetParameter("POSDatabaseInstance", drow("POSDatabaseInstance").ToString)
                    commandSender.SetParameter("POSDatabaseName", drow("POSDatabaseName").ToString)
                    commandSender.SetParameter("POSDatabaseUserName", drow("POSDatabaseUserName").ToString)
                    commandSender.SetParameter("POSDatabasePassword", drow("POSDatabasePassword").ToString)
                    commandSender.SetParameter("AcClientSocketID", drow("AcClientSocketID").ToString)
                    commandSender.SetParameter("AcLocationID", drow("AcLocationID").ToString)

                    ' The flag update below runs whether or not this insert reported an error into
                    ' eRscMaster.
                    commandSender.ExecuteNonQueryCommand(eRscMaster)

                    ' Step 1.3
                    Dim sqlCmd As New SmartSQLClientCommand("UPDATE AcClientSocketPOSServer SET IsNew = 'N' WHERE AcClientSocketID = @AcClientSocketID#s AND IsNew = 'Y'")
                    sqlCmd.SetParameter("AcClientSocketID", drow("AcClientSocketID").ToString)
                    sqlCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                Next


            End If

        Catch ex As Exception
            ' Only the exception message is kept.
            eRscMaster.Add(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the POS server rows for this counter's download location and inserts each one
    ''' through SmartSQLClientCommand. When the fetch returns nothing, the local table is cleared
    ''' instead. Exceptions are caught the same way as in the upload method.
    ''' </summary>
    Private Sub DoDownloadMemberGroupLimitedQtyPOSServer(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        Try
            ' Step 2.1
            Dim commandSender As New SmartCommand("EXEC pfSyncAcPromotionMemberGroupPlanDownloadPOSServerSelect @AcLocationID#s")
            ' The location is whatever GetPOSCounterDownload returns on the shared SmartSQLClient
            ' instance.
            commandSender.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload())

            Dim dTable As DataTable
            dTable = commandSender.ExecuteDataTable(eRscMaster)

            'Update progress bar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar is sized to the fetched row count; an empty result leaves maximum 0.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dTable.Rows.Count)

            ' An empty result takes the else branch, which removes every row of
            ' AcClientSocketPOSServer.
            If dTable.Rows.Count > 0 Then

                ' Step 2.2
                For Each drow As DataRow In dTable.Rows
                    'Update progress bar postion & Application.DoEvents
                    'Step 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                    System.Windows.Forms.Application.DoEvents()

                    ' Twelve parameters are bound. The two date columns use the #t marker, and the
                    ' rest use #s.
                    Dim sqlCmd As New SmartSQLClientCommand("EXEC pfSyncAcPromotionMemberGroupPlanDownloadPOSServerInsert @IsPOSServer#s, @POSDatabaseInstance#s, @POSDatabaseName#s, @POSDatabaseUserName#s, @POSDatabasePassword#s, @AcClientSocketID#s, @AcLocationID#s, @IsNew#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t ")
                    sqlCmd.SetParameter("IsPOSServer", drow("IsPOSServer").ToString)
                    sqlCmd.SetParameter("POSDatabaseInstance", drow("POSDatabaseInstance").ToString)
                    sqlCmd.SetParameter("POSDatabaseName", drow("POSDatabaseName").ToString)
                    sqlCmd.SetParameter("POSDatabaseUserName", drow("POSDatabaseUserName").ToString)
                    sqlCmd.SetParameter("POSDatabasePassword", drow("POSDatabasePassword").ToString)
                    sqlCmd.SetParameter("AcClientSocketID", drow("AcClientSocketID").ToString)
                    sqlCmd.SetParameter("AcLocationID", drow("AcLocationID").ToString)
                    ' IsNew is fixed to "N" rather than copied from the fetched row, so downloaded
                    ' rows never match the IsNew = 'Y' condition used by the upload's flag update.
                    sqlCmd.SetParameter("IsNew", "N")
                    sqlCmd.SetParameter("CreateBy", drow("CreateBy").ToString)
                    ' Dates are bound as their ToString text. A DBNull value becomes an empty
                    ' string.
                    sqlCmd.SetParameter("CreateDate", drow("CreateDate").ToString)
                    sqlCmd.SetParameter("EditBy", drow("EditBy").ToString)
                    sqlCmd.SetParameter("EditDate", drow("EditDate").ToString)
                    sqlCmd.ExecuteNonQueryCommandAsync(eRscMaster)

                Next

            Else
                ' This delete has no Where clause, so it clears the table for every socket and
                ' location.
                Dim sqlCmd As New SmartSQLClientCommand("DELETE FROM AcClientSocketPOSServer")
                sqlCmd.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        Catch ex As Exception
            ' As in the upload, any exception stops the remaining rows and only its message is
            ' recorded.
            eRscMaster.Add(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Signature for a callback that takes a log message and two flags, one for a finished part job
    ''' and one for all jobs finished.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)

End Class
