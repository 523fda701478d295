' Downloads POS modifier data for this counter's location from the server and mirrors it into
' local tables. The tables cover modifier groups, modifiers, the modifier item flow and each
' stock's first-level modifier group, plus stock combo headers and details when the installed
' versions allow it. Each section follows the same path: run a server query for the location,
' reset the progress bar to the row count, and push each row through an add-or-update stored
' procedure. It then reads the local table back and deletes any local row whose key is absent from
' the server rows. When the class is built with DownloadAll true, the modifier, modifier item and
' combo tables are truncated before loading and their delete passes are skipped. Errors from each
' call are gathered into the caller's eRscMaster list instead of stopping the run, and the delete
' passes run only while that list is empty.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class SyncPOSModifier
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll selects fresh mode through the inherited IsFreshDownloadAll flag: later sections
    ''' truncate their local tables before loading and skip their delete passes. AcModifierGroup is
    ''' neither truncated nor spared its delete pass in either mode.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs every section in a fixed order on the calling thread, blocking on each asynchronous
    ''' call through .Result. pbarMaster is reused for every section, and eRscMaster is passed ByRef
    ''' and collects error text from the steps.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl,
                               ByRef eRscMaster As SmartAccErrMsgList)


        ' The start and end log entries share a label built from the section name and the
        ' inherited SyncProcessBatchID, so both entries of one run can be matched in the log.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Modifier Download", SyncProcessBatchID), "", "")

        'Get POS LocationID
        Dim LocationID = SmartSQLClient.Instance.GetPOSCounterDownload()

        ' cpS is reused for all three location queries below; each reuse swaps its SQL and sets
        ' AcLocationID again before executing.
        Dim cpS As SmartCommand
        Dim dtMod As DataTable, dtModF As DataTable

        ''AC Modifier Group
        cpS = New SmartCommand("Exec pfSyncAcPOSModifierGroupCompanySelect @AcLocationID#s")
        cpS.SetParameter("AcLocationID", LocationID)

        ' Server groups go into the inherited dtServerData table, which must stay unchanged until
        ' the group delete pass below has compared local codes against it.
        dtServerData = cpS.ExecuteDataTable(eRscMaster)
        ' Each section resets the bar to zero and sets its maximum to the row count, then steps it
        ' once per row; with zero rows the bar stays at zero.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each drd As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the form repaint and handle input between rows, because each .Result
            ' below blocks the UI thread until the database call finishes.
            Application.DoEvents()

            ' Only the group code is sent to the add-or-update procedure, so no other server
            ' column of the group travels with this call.
            Dim cpDn = New SqlCommand
            cpDn.CommandType = CommandType.StoredProcedure
            cpDn.CommandText = "pfSyncAcModifierGroupAddNewUpdateExists"

            Using cp = cpDn
                cp.Parameters.Add("@Code", SqlDbType.NVarChar).Value = drd("AcPOSModifierGroupID")
                Dim eRscDn As New SmartAccErrMsgList
                eRscDn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cp).Result
                ' A failed row only appends its error text and the loop carries on with the next
                ' group, so one bad row does not stop the rest.
                If eRscDn.Count > 0 Then eRscMaster.Add(eRscDn.Text)


            End Using
        Next

        ' Local codes are read after the upsert loop, so groups just written from the server are
        ' in this list and will find their match below.
        Dim CpCmd As New SmartSQLClientCommand("Select Code From AcModifierGroup")
        Dim dt As DataTable = CpCmd.ExecuteDataTable(eRscMaster)

        ' The group delete pass runs in both modes but only while no error has been recorded; a
        ' failed server or local read would otherwise make existing groups look absent and get
        ' them deleted.
        If eRscMaster.Count = 0 Then
            ''Delete AC Modifier Group
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            For Each dr As DataRow In dt.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cpSel As New SmartCommand("AcPOSModifierGroupID=@Code#s")
                cpSel.SetParameter("Code", dr.Item("Code").ToString())
                ' GenerateScript renders the filter with the code inlined, and DataTable.Select
                ' evaluates it against the server rows in memory, not in the database. Example:
                ' server groups A and B with local groups A, B and C leave only C without a match,
                ' so only C is deleted.
                Dim drs As DataRow() = dtServerData.Select(cpSel.GenerateScript(cpSel.SQL, False))

                If drs.Length = 0 Then
                    Dim CpCmdDel As New SmartSQLClientCommand("Delete From AcModifierGroup Where Code=@Code#s")
                    CpCmdDel.SetParameter("Code", dr.Item("Code").ToString())
                    Dim eRscDel As New SmartAccErrMsgList
                    ' The delete is rendered to a script string by GenerateScript and run as plain
                    ' text; its errors are appended the same way as the upserts'.
                    eRscDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(CpCmdDel.GenerateScript(CpCmdDel.SQL)).Result
                    If eRscDel.Count > 0 Then eRscMaster.Add(eRscDel.Text)
                End If
            Next
        End If

        ''Ac Modifier
        cpS.SQL = "Exec pfSyncAcPOSModifierGroupCompanyItemSelect @AcLocationID#s"
        cpS.SetParameter("AcLocationID", LocationID)
        ' dtMod first holds the server modifier rows and is later reassigned to the item flow
        ' rows, so the modifier delete pass must run before that reassignment.
        dtMod = cpS.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMod.Rows.Count)

        ' Fresh mode empties AcModifier before loading, so the loop rebuilds it from server rows
        ' alone; the truncate is skipped once any error has been recorded.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcModifier").Result
        End If

        For Each drM As DataRow In dtMod.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cpDn = New SqlCommand
            cpDn.CommandType = CommandType.StoredProcedure
            cpDn.CommandText = "pfSyncAcModifierAddNewUpdateExists"

            Using cp = cpDn
                ' Group, description and barcode sent here are the three values the delete pass
                ' below matches on; stock flag and price are the remaining values passed.
                cp.Parameters.Add("@ModifierGroup", SqlDbType.NVarChar).Value = drM("AcPOSModifierGroupID")
                cp.Parameters.Add("@Modifier", SqlDbType.NVarChar).Value = drM("ModifierItemDesc")
                cp.Parameters.Add("@IsStk", SqlDbType.NVarChar).Value = drM("ModifierItemIsStock")
                cp.Parameters.Add("@Price", SqlDbType.Decimal).Value = drM("ModifierItemPrice")
                cp.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = drM("StockBarcode")

                Dim eRscDn As New SmartAccErrMsgList
                eRscDn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cp).Result
                If eRscDn.Count > 0 Then eRscMaster.Add(eRscDn.Text)
            End Using
        Next

        ' Incremental mode only: after a fresh-mode truncate the table holds nothing but server
        ' rows, so there is nothing stale to remove.
        If Not IsFreshDownloadAll Then

            ''Delete Ac Modifier
            Dim CpCmdMod As New SmartSQLClientCommand("Select ModifierGroup,Modifier,Barcode From AcModifier")
            dtModF = CpCmdMod.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtModF.Rows.Count)

                For Each drModF As DataRow In dtModF.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim cpSel As New SmartCommand("AcPOSModifierGroupID=@ModifierGroup#s And ModifierItemDesc=@Modifier#s And StockBarcode=@Barcode#s")
                    cpSel.SetParameter("ModifierGroup", drModF("ModifierGroup").ToString())
                    cpSel.SetParameter("Modifier", drModF("Modifier").ToString())
                    cpSel.SetParameter("Barcode", drModF("Barcode").ToString())

                    ' All three columns must match one server row. A local modifier whose barcode
                    ' differs from every server row with the same group and description finds no
                    ' match and is deleted.
                    Dim drs As DataRow() = dtMod.Select(cpSel.GenerateScript(cpSel.SQL, False))

                    If drs.Length = 0 Then
                        Dim CpCmdDel As New SmartSQLClientCommand("Delete From AcModifier Where ModifierGroup=@ModifierGroup#s And Modifier=@Modifier#s And Barcode=@Barcode#s")
                        CpCmdDel.SetParameter("ModifierGroup", drModF("ModifierGroup").ToString())
                        CpCmdDel.SetParameter("Modifier", drModF("Modifier").ToString())
                        CpCmdDel.SetParameter("Barcode", drModF("Barcode").ToString())
                        Dim eRscDel As New SmartAccErrMsgList
                        eRscDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(CpCmdDel.GenerateScript(CpCmdDel.SQL)).Result
                        If eRscDel.Count > 0 Then eRscMaster.Add(eRscDel.Text)
                    End If
                Next
            End If
        End If

        ''Ac Mod Modifer Item
        cpS.SQL = "Exec pfSyncAcPOSModifierItemFlowSelect @AcLocationID#s"
        cpS.SetParameter("AcLocationID", LocationID)
        ' dtMod is overwritten with the item flow rows, which carry barcode, group, group
        ' quantity, next group and ModifierLevel; the first-group rebuild and the item delete pass
        ' both read this table.
        dtMod = cpS.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMod.Rows.Count)

        ' Fresh mode empties AcModifierItem before loading, as it did for AcModifier above.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcModifierItem").Result
        End If

        For Each drM As DataRow In dtMod.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cpDn = New SqlCommand
            cpDn.CommandType = CommandType.StoredProcedure
            cpDn.CommandText = "pfSyncAcModifierItemAddNewUpdateExists"

            Using cp = cpDn
                ' Barcode and group are the pair the item delete pass matches on; group quantity
                ' is sent as an integer and next group as text.
                cp.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = drM("StockBarcode")
                cp.Parameters.Add("@ModifierGroup", SqlDbType.NVarChar).Value = drM("ModifierGroup")
                cp.Parameters.Add("@ModifierGroupQty", SqlDbType.Int).Value = drM("ModifierGroupQty")
                cp.Parameters.Add("@NextModifierGroup", SqlDbType.NVarChar).Value = drM("NextModifierGroup")
                Dim eRscDn As New SmartAccErrMsgList
                eRscDn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cp).Result
                If eRscDn.Count > 0 Then eRscMaster.Add(eRscDn.Text)
            End Using
        Next

        ' AcStkAllFirstModGrp is rebuilt in both modes, but only when no error has been recorded:
        ' it is truncated and refilled from the item flow rows whose ModifierLevel is 'LEVEL 01'.
        If dtMod IsNot Nothing And eRscMaster.Count = 0 Then
            Dim dtR As DataRow()
            ' Example: item flow rows for barcode X at LEVEL 01 with group G1 and at LEVEL 02 with
            ' group G2 yield one insert, X with first group G1.
            dtR = dtMod.Select("ModifierLevel='LEVEL 01'")

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtR.Length)

            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcStkAllFirstModGrp").Result

            For Each item As DataRow In dtR
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cpDn = New SqlCommand
                cpDn.CommandType = CommandType.StoredProcedure
                cpDn.CommandText = "pfSyncAcStkAllFirstModGrpInsert"

                Using cp = cpDn
                    ' The ModifierGroup of a level-one row is what gets stored as that barcode's
                    ' first modifier group.
                    cp.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = item("StockBarcode")
                    cp.Parameters.Add("@FirstModifierGroup", SqlDbType.NVarChar).Value = item("ModifierGroup")
                    Dim eRscDn As New SmartAccErrMsgList
                    eRscDn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cp).Result
                    If eRscDn.Count > 0 Then eRscMaster.Add(eRscDn.Text)
                End Using
            Next

        End If

        ''Delete Ac Modifer Item
        If Not IsFreshDownloadAll Then
            ' Incremental delete pass for items, keyed on barcode plus group and checked against
            ' dtMod, which still holds the item flow rows at this point.
            Dim CpCmdModItm As New SmartSQLClientCommand("Select Barcode, ModifierGroup From AcModifierItem")
            dtModF = CpCmdModItm.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtModF.Rows.Count)

                For Each drModF As DataRow In dtModF.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim cpSel As New SmartCommand("StockBarcode=@Barcode#s And ModifierGroup=@ModifierGroup#s")
                    cpSel.SetParameter("Barcode", drModF("Barcode").ToString())
                    cpSel.SetParameter("ModifierGroup", drModF("ModifierGroup").ToString())
                    ' Example: local rows (X, G1) and (X, G3) against server rows (X, G1) and (X,
                    ' G2) leave only (X, G3) without a match, so only that row is deleted.
                    Dim drs As DataRow() = dtMod.Select(cpSel.GenerateScript(cpSel.SQL, False))

                    If drs.Length = 0 Then
                        Dim CpCmdDel As New SmartSQLClientCommand("Delete From AcModifierItem Where ModifierGroup=@ModifierGroup#s And Barcode=@Barcode#s")
                        CpCmdDel.SetParameter("ModifierGroup", drModF("ModifierGroup").ToString())
                        CpCmdDel.SetParameter("Barcode", drModF("Barcode").ToString())
                        Dim eRscDel As New SmartAccErrMsgList
                        eRscDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(CpCmdDel.GenerateScript(CpCmdDel.SQL)).Result
                        If eRscDel.Count > 0 Then eRscMaster.Add(eRscDel.Text)
                    End If
                Next
            End If
        End If

        'pf Start

        If SmartUpdaterInfo.Instance.POSVersion >= "2022.3 Build 0014" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0011" Then

            'AcStockComboM
            Dim CpCmdCM As New SmartCommand("select a.* from AcStockComboM a join  AcLocation b on a.AcCompanyID= b.AcCompanyID where b.AcLocationID= @AcLocationID#s")
            CpCmdCM.SetParameter("AcLocationID", LocationID)
            ' This whole combo block runs only when both installed version values compare at or
            ' above the given values. Combo headers come from the company that owns this location,
            ' through the join of AcStockComboM to AcLocation on AcCompanyID.
            Dim dtCM As DataTable = CpCmdCM.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtCM.Rows.Count)

                ' In fresh mode AcStockComboM is emptied before loading, and any truncate error is
                ' appended to eRscMaster like the row errors.
                If IsFreshDownloadAll And eRscMaster.Count = 0 Then
                    Dim eRscTr As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcStockComboM").Result
                    If eRscTr.Count > 0 Then eRscMaster.Add(eRscTr.Text)
                End If


                ' Every header column, including the create and edit audit values, is passed to
                ' the add-or-update procedure.
                For Each drd As DataRow In dtCM.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim cpDn = New SqlCommand
                    cpDn.CommandType = CommandType.StoredProcedure
                    cpDn.CommandText = "pfSyncAcStockComboMAddNewUpdateExists"

                    Using cp = cpDn
                        cp.Parameters.Add("@AcStockComboMID", SqlDbType.NVarChar).Value = drd("AcStockComboMID")
                        cp.Parameters.Add("@AcStockComboMDesc", SqlDbType.NVarChar).Value = drd("AcStockComboMDesc")
                        cp.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drd("AcCompanyID")
                        cp.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = drd("AcStockID")
                        cp.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = drd("AcStockUOMID")
                        cp.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drd("IsActive")
                        cp.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drd("CreateBy")
                        cp.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drd("CreateDate")
                        cp.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drd("EditBy")
                        cp.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drd("EditDate")

                        Dim eRscDn As New SmartAccErrMsgList
                        eRscDn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cp).Result
                        If eRscDn.Count > 0 Then eRscMaster.Add(eRscDn.Text)


                    End Using
                Next
            End If


            If Not IsFreshDownloadAll Then
                ''Delete AcStockComboM
                CpCmd = New SmartSQLClientCommand("select * from AcStockComboM")
                ' CpCmd and dt from the group section are reused here to read every local combo
                ' header.
                dt = CpCmd.ExecuteDataTable(eRscMaster)

                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

                    For Each dr As DataRow In dt.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim CpCmdD As New SmartCommand("AcStockComboMID=@AcStockComboMID#s")
                        CpCmdD.SetParameter("AcStockComboMID", dr.Item("AcStockComboMID").ToString())


                        ' Local headers are matched to server headers by AcStockComboMID alone.
                        ' dtCM must still hold the header rows here, which is why the detail query
                        ' below reassigns dtCM only after this pass.
                        Dim drs As DataRow() = dtCM.Select(CpCmdD.GenerateScript(CpCmdD.SQL, False))

                        If drs.Length = 0 Then
                            Dim CpCmdDel As New SmartSQLClientCommand("Delete From AcStockComboM Where AcStockComboMID=@AcStockComboMID#s")
                            CpCmdDel.SetParameter("AcStockComboMID", dr.Item("AcStockComboMID").ToString())
                            Dim eRscDel As New SmartAccErrMsgList
                            eRscDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(CpCmdDel.GenerateScript(CpCmdDel.SQL)).Result
                            If eRscDel.Count > 0 Then eRscMaster.Add(eRscDel.Text)
                        End If
                    Next
                End If
            End If

            ''AcStockComboD
            Dim CpCmdCD As New SmartCommand("select a.* from AcStockComboD a join  AcLocation b on a.AcCompanyID= b.AcCompanyID where b.AcLocationID= @AcLocationID#s")
            CpCmdCD.SetParameter("AcLocationID", LocationID)
            ' Details are fetched for the location's company in the same way as the headers, and
            ' they replace the header rows in dtCM.
            dtCM = CpCmdCD.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtCM.Rows.Count)

                ' Fresh mode empties AcStockComboD before loading, appending any truncate error.
                If IsFreshDownloadAll And eRscMaster.Count = 0 Then
                    Dim eRscTr As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcStockComboD").Result
                    If eRscTr.Count > 0 Then eRscMaster.Add(eRscTr.Text)
                End If
                For Each drd As DataRow In dtCM.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim cpDn = New SqlCommand
                    cpDn.CommandType = CommandType.StoredProcedure
                    cpDn.CommandText = "pfSyncAcStockComboDAddNewUpdateExists"

                    Using cp = cpDn
                        ' Each detail row carries its own AcStockComboDID and its header's
                        ' AcStockComboMID, plus item number, display order, stock flag,
                        ' description, quantity, price and audit values.
                        cp.Parameters.Add("@AcStockComboDID", SqlDbType.NVarChar).Value = drd("AcStockComboDID")
                        cp.Parameters.Add("@AcStockComboMID", SqlDbType.NVarChar).Value = drd("AcStockComboMID")
                        cp.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drd("AcCompanyID")
                        cp.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = drd("AcStockID")
                        cp.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = drd("AcStockUOMID")
                        cp.Parameters.Add("@ItemNo ", SqlDbType.Int).Value = drd("ItemNo")
                        cp.Parameters.Add("@ItemDisplaySeq ", SqlDbType.Decimal).Value = drd("ItemDisplaySeq")
                        cp.Parameters.Add("@ComboItemIsStock ", SqlDbType.NVarChar).Value = drd("ComboItemIsStock")
                        cp.Parameters.Add("@ComboItemDesc ", SqlDbType.NVarChar).Value = drd("ComboItemDesc")
                        cp.Parameters.Add("@ComboItemQuantity ", SqlDbType.Decimal).Value = drd("ComboItemQuantity")
                        cp.Parameters.Add("@ComboItemPrice ", SqlDbType.Decimal).Value = drd("ComboItemPrice")
                        cp.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drd("CreateBy")
                        cp.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drd("CreateDate")
                        cp.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drd("EditBy")
                        cp.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drd("EditDate")
                        Dim eRscDn As New SmartAccErrMsgList
                        eRscDn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cp).Result
                        If eRscDn.Count > 0 Then eRscMaster.Add(eRscDn.Text)
                    End Using
                Next
            End If


            ' Detail delete pass: local details whose AcStockComboDID is absent from the server
            ' detail rows are deleted, using the same in-memory match as the headers.
            If Not IsFreshDownloadAll Then
                ''Delete AcStockComboD
                CpCmd = New SmartSQLClientCommand("select * from AcStockComboD")
                dt = CpCmd.ExecuteDataTable(eRscMaster)

                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

                    For Each dr As DataRow In dt.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim CpCmdD As New SmartCommand("AcStockComboDID=@AcStockComboDID#s")
                        CpCmdD.SetParameter("AcStockComboDID", dr.Item("AcStockComboDID").ToString())


                        Dim drs As DataRow() = dtCM.Select(CpCmdD.GenerateScript(CpCmdD.SQL, False))

                        If drs.Length = 0 Then
                            Dim CpCmdDel As New SmartSQLClientCommand("Delete From AcStockComboD Where AcStockComboDID=@AcStockComboDID#s")
                            CpCmdDel.SetParameter("AcStockComboDID", dr.Item("AcStockComboDID").ToString())
                            Dim eRscDel As New SmartAccErrMsgList
                            eRscDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(CpCmdDel.GenerateScript(CpCmdDel.SQL)).Result
                            If eRscDel.Count > 0 Then eRscMaster.Add(eRscDel.Text)
                        End If
                    Next
                End If
            End If
            'pf End

        End If

        ' When any step failed, the end entry carries the collected error text after a line break;
        ' otherwise it logs a bare End.
        If eRscMaster.Count > 0 Then SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS Modifier Download", SyncProcessBatchID), "", "") Else SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS Modifier Download", SyncProcessBatchID), "", "")

    End Sub

End Class
