' Mirrors POS modifier data for the location returned by GetPOSCounterDownload into local tables,
' in a fixed order: modifier groups, modifiers, item flow, then the first modifier group per
' barcode. Each stage reads source rows with SmartCommand and upserts them one at a time through
' pfSync stored procedures run by SmartSQLClient. Local groups are pruned in both modes; modifiers
' and item flow rows are pruned only when not doing a fresh download. All stages share the error
' list eRscMaster: failures are appended and the run goes on, but every truncate and delete runs
' only while that list is still empty.
Imports SmartAccClass.AdmUsers
Imports SmartAccLibrary
Imports DevExpress.XtraEditors

Public Class SyncPOSModifier
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll = True selects fresh mode, where AcModifier and AcModifierItem are truncated and
    ''' refilled and their pruning passes are skipped. False keeps the existing rows, upserts over
    ''' them and deletes the ones gone from the source.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs every stage in sequence on the calling thread. Each ExecuteNonQueryAsync call is waited
    ''' on with .Result, and Application.DoEvents after each progress step keeps the form
    ''' responsive. eRscMaster is ByRef because the truncate steps replace the list object instead
    ''' of appending to it.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS Modifier Download", SyncProcessBatchID))
        ' This one location value drives all three source selects below.
        Dim AcLocation As String = SmartSQLClient.Instance().GetPOSCounterDownload()
        Dim cmd As New SmartCommand("Exec pfSyncAcPOSModifierGroupCompanySelect @AcLocationID#s")
        cmd.SetParameter("AcLocationID", AcLocation)
        ' Kept in dtServerData so the group pruning pass can look up each local code in it after
        ' the upserts.
        dtServerData = cmd.ExecuteDataTable(eRscMaster)
        ' Each stage resets the bar to 0, sets its maximum to that stage's row count, then adds
        ' one per row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using sqlscmd As New SqlClient.SqlCommand
                sqlscmd.CommandType = CommandType.StoredProcedure
                sqlscmd.CommandText = "pfSyncAcModifierGroupAddNewUpdateExists"
                ' The procedure gets only the group ID, as @Code. An error for one row is appended
                ' and the loop goes on to the next row.
                sqlscmd.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr!AcPOSModifierGroupID
                Dim scriptRsc As New SmartAccErrMsgList
                scriptRsc = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlscmd).Result
                If scriptRsc.Count > 0 Then eRscMaster.Add(scriptRsc.Text)
            End Using
        Next
        Dim scModifierGroup As New SmartSQLClientCommand("Select Code From AcModifierGroup")
        Dim dtLimitedModifierGroup As DataTable
        dtLimitedModifierGroup = scModifierGroup.ExecuteDataTable(eRscMaster)
        ' Any error so far, whether from the select or from any upsert, skips the pruning, so
        ' nothing is deleted on the strength of a partial result.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLimitedModifierGroup.Rows.Count)
            For Each drLimitedModifierGroup As DataRow In dtLimitedModifierGroup.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim cmFindSubgroup As New SmartCommand("AcPOSModifierGroupID=@Code#s")
                cmFindSubgroup.SetParameter("Code", drLimitedModifierGroup!Code.ToString)
                Dim drFillResult() As DataRow
                ' DataTable.Select filters the in-memory source rows with the expression built
                ' from the filter text and the local code. No match means the group is gone from
                ' the source. Example: local codes A, B and C against source A and C delete B
                ' only.
                drFillResult = dtServerData.Select(cmFindSubgroup.GenerateScript(cmFindSubgroup.SQL, False))
                If drFillResult.Length = 0 Then
                    Dim scDeleteSubgroup As New SmartSQLClientCommand("Delete From AcModifierGroup Where Code=@Code#s")
                    scDeleteSubgroup.SetParameter("Code", drLimitedModifierGroup!Code.ToString)
                    Dim ScriptReturn As New SmartAccErrMsgList
                    ScriptReturn = SmartSQLClient.Instance().ExecuteNonQueryAsync(scDeleteSubgroup.GenerateScript(scDeleteSubgroup.SQL)).Result
                    If ScriptReturn.Count > 0 Then eRscMaster.Add(ScriptReturn.Text)
                End If
            Next
        End If

        ' The same command object is reused with new SQL, and the location parameter is set again.
        cmd.SQL = "Exec pfSyncAcPOSModifierGroupCompanyItemSelect @AcLocationID#s"
        cmd.SetParameter("AcLocationID", AcLocation)
        Dim dt = cmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        ' In fresh mode the modifier table is emptied first, so the upserts below rebuild it. The
        ' assignment replaces the error list, which is empty here because of the Count = 0 check.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync("Truncate Table AcModifier").Result
        End If
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using sqlscmd As New SqlClient.SqlCommand
                sqlscmd.CommandType = CommandType.StoredProcedure
                sqlscmd.CommandText = "pfSyncAcModifierAddNewUpdateExists"
                sqlscmd.Parameters.Add("@ModifierGroup", SqlDbType.NVarChar).Value = dr!AcPOSModifierGroupID
                sqlscmd.Parameters.Add("@Modifier", SqlDbType.NVarChar).Value = dr!ModifierItemDesc
                sqlscmd.Parameters.Add("@IsStk", SqlDbType.NVarChar).Value = dr!ModifierItemIsStock
                sqlscmd.Parameters.Add("@Price", SqlDbType.Decimal).Value = dr!ModifierItemPrice
                sqlscmd.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = dr!StockBarcode
                Dim scriptRsc As New SmartAccErrMsgList
                scriptRsc = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlscmd).Result
                If scriptRsc.Count > 0 Then eRscMaster.Add(scriptRsc.Text)
            End Using
        Next

        ' Runs only in incremental mode; after a truncate and reload there is nothing stale to
        ' remove.
        If IsFreshDownloadAll = False Then
            Dim scModifier As New SmartSQLClientCommand("Select ModifierGroup,Modifier,Barcode From AcModifier")
            Dim dtAcModifier As DataTable
            dtAcModifier = scModifier.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcModifier.Rows.Count)
                For Each drModifier As DataRow In dtAcModifier.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' A local modifier survives only if the source has a row with the same group,
                    ' description and barcode. The filter uses the source column names, while the
                    ' values come from the local columns ModifierGroup, Modifier and Barcode.
                    Dim cmFindSubgroup As New SmartCommand("AcPOSModifierGroupID=@ModifierGroup#s And ModifierItemDesc=@Modifier#s And StockBarcode=@Barcode#s")
                    cmFindSubgroup.SetParameter("ModifierGroup", drModifier!ModifierGroup.ToString)
                    cmFindSubgroup.SetParameter("Modifier", drModifier!Modifier.ToString)
                    cmFindSubgroup.SetParameter("Barcode", drModifier!Barcode.ToString)
                    Dim drFillResult() As DataRow = dt.Select(cmFindSubgroup.GenerateScript(cmFindSubgroup.SQL, False))
                    If drFillResult.Length = 0 Then
                        Dim scDeleteModifier As New SmartSQLClientCommand("Delete From AcModifier Where ModifierGroup=@ModifierGroup#s And Modifier=@Modifier#s And Barcode=@Barcode#s")
                        scDeleteModifier.SetParameter("ModifierGroup", drModifier!ModifierGroup.ToString)
                        scDeleteModifier.SetParameter("Modifier", drModifier!Modifier.ToString)
                        scDeleteModifier.SetParameter("Barcode", drModifier!Barcode.ToString)
                        Dim ScriptReturn As New SmartAccErrMsgList
                        ScriptReturn = SmartSQLClient.Instance().ExecuteNonQueryAsync(scDeleteModifier.GenerateScript(scDeleteModifier.SQL)).Result
                        If ScriptReturn.Count > 0 Then eRscMaster.Add(ScriptReturn.Text)
                    End If
                Next
            End If
        End If

        ' dt now holds the item flow rows and is used again by the first-group rebuild and by the
        ' item pruning below.
        cmd.SQL = "Exec pfSyncAcPOSModifierItemFlowSelect @AcLocationID#s"
        cmd.SetParameter("AcLocationID", AcLocation)
        dt = cmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        ' Same fresh-mode rule as for AcModifier: empty the table before the upserts, and only
        ' while no error is recorded.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync("Truncate Table AcModifierItem").Result
        End If
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using sqlscmd As New SqlClient.SqlCommand
                sqlscmd.CommandType = CommandType.StoredProcedure
                sqlscmd.CommandText = "pfSyncAcModifierItemAddNewUpdateExists"
                sqlscmd.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = dr!StockBarcode
                sqlscmd.Parameters.Add("@ModifierGroup", SqlDbType.NVarChar).Value = dr!ModifierGroup
                sqlscmd.Parameters.Add("@ModifierGroupQty", SqlDbType.Int).Value = dr!ModifierGroupQty
                sqlscmd.Parameters.Add("@NextModifierGroup", SqlDbType.NVarChar).Value = dr!NextModifierGroup
                Dim scriptRsc As New SmartAccErrMsgList
                scriptRsc = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlscmd).Result
                If scriptRsc.Count > 0 Then eRscMaster.Add(scriptRsc.Text)
            End Using
        Next

        ' The first-group table is rebuilt in both modes: truncated, then filled from item flow
        ' rows whose ModifierLevel is 'LEVEL 01'. A barcode with rows at 'LEVEL 01' and at a later
        ' level gets only its 'LEVEL 01' group here.
        If dt IsNot Nothing And eRscMaster.Count = 0 Then
            Dim drStkAllFirstModGrp() As DataRow = dt.Select("ModifierLevel='LEVEL 01'")

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, drStkAllFirstModGrp.Length)

            ' Replaces the error list with the truncate result. The inserts below run whatever
            ' that result held, and they append their own errors.
            eRscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync("Truncate Table AcStkAllFirstModGrp").Result
            For Each drFirstModGrp As DataRow In drStkAllFirstModGrp
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using sqlscmd As New SqlClient.SqlCommand
                    sqlscmd.CommandType = CommandType.StoredProcedure
                    sqlscmd.CommandText = "pfSyncAcStkAllFirstModGrpInsert"
                    sqlscmd.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = drFirstModGrp!StockBarcode
                    sqlscmd.Parameters.Add("@FirstModifierGroup", SqlDbType.NVarChar).Value = drFirstModGrp!ModifierGroup
                    Dim scriptRsc As New SmartAccErrMsgList
                    scriptRsc = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlscmd).Result
                    If scriptRsc.Count > 0 Then eRscMaster.Add(scriptRsc.Text)
                End Using
            Next
        End If

        ' Incremental pruning of AcModifierItem: a local row is deleted when no item flow row has
        ' the same barcode and modifier group.
        If IsFreshDownloadAll = False Then
            Dim scModifierItem As New SmartSQLClientCommand("Select Barcode, ModifierGroup From AcModifierItem")
            Dim dtAcModifierItem As DataTable
            dtAcModifierItem = scModifierItem.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcModifierItem.Rows.Count)
                For Each drModifierItem As DataRow In dtAcModifierItem.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim cmFindSubgroup As New SmartCommand("StockBarcode=@Barcode#s And ModifierGroup=@ModifierGroup#s")
                    cmFindSubgroup.SetParameter("Barcode", drModifierItem!Barcode.ToString)
                    cmFindSubgroup.SetParameter("ModifierGroup", drModifierItem!ModifierGroup.ToString)
                    Dim drFillResult() As DataRow
                    drFillResult = dt.Select(cmFindSubgroup.GenerateScript(cmFindSubgroup.SQL, False))
                    If drFillResult.Length = 0 Then
                        Dim scDeleteModifierItem As New SmartSQLClientCommand("Delete From AcModifierItem Where ModifierGroup=@ModifierGroup#s And Barcode=@Barcode#s")
                        scDeleteModifierItem.SetParameter("ModifierGroup", drModifierItem!ModifierGroup.ToString)
                        scDeleteModifierItem.SetParameter("Barcode", drModifierItem!Barcode.ToString)
                        Dim ScriptReturn As New SmartAccErrMsgList
                        ScriptReturn = SmartSQLClient.Instance().ExecuteNonQueryAsync(scDeleteModifierItem.GenerateScript(scDeleteModifierItem.SQL)).Result
                        If ScriptReturn.Count > 0 Then eRscMaster.Add(ScriptReturn.Text)
                    End If
                Next
            End If
        End If

        ' Logs the end of the run with the batch ID, and adds the collected error text when any
        ' stage failed.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS Modifier Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Modifier Download", SyncProcessBatchID))
        End If
    End Sub

End Class
