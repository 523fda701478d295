' Copies POS menu data for the location returned by GetPOSCounterDownload from the source database
' into the local one. Source rows are read through SmartCommand and written through
' SmartSQLClient. Add-on menus and their templates are mirrored table by table: a fresh download
' truncates each local table, otherwise local rows absent from the source are deleted, and then
' every source row is inserted or updated by its key. Company menu settings, menus, categories,
' category placements and item placements are then rebuilt through stored procedures; on an
' incremental run this happens only when a change-date check finds rows edited after the last
' recorded sync. Errors collect in the ByRef eRscMaster list, whose emptiness gates most later
' steps, and several steps or parameters apply only once the versions reported by SmartUpdaterInfo
' reach given values.
Imports System.Text
Imports SmartAccLibrary.SmartSQLClient

Public Class SyncPOSMenu
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll picks the mode for every stage: True empties local tables and reloads them,
    ''' False reconciles them against the source and skips the menu stages when nothing changed.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs every stage in a fixed order on the calling thread. Each local call is waited on
    ''' through .Result, so the method blocks until that call ends, and Application.DoEvents inside
    ''' the loops lets the UI process messages meanwhile. pbarMaster is reset and reused for each
    ''' stage. eRscMaster is both the error output and the gate for later steps, and several
    ''' truncate calls assign a new list to it instead of appending.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        ' Pairs with the End entry at the bottom of the method; both are tagged with the batch ID
        ' so they can be matched in the log.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS Menu Download", SyncProcessBatchID), "", "")

        Dim strLocation As String

        ' Every source query below is filtered on this location value.
        strLocation = SmartSQLClient.Instance.GetPOSCounterDownload()

        ' Versions are compared as strings, so ordering goes character by character and only holds
        ' while the version text keeps the same fixed-width layout. When either check fails the
        ' whole add-on stage is skipped and the local add-on tables keep their current rows.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0001" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0001" Then
            Dim sc As SmartCommand

            ' The template assignments for this location decide whether any add-on data applies
            ' here at all.
            sc = New SmartCommand("Select * From AcPOSAddOnMenuTemplateAs Where AcLocationID=@AcLocationID#s")
            sc.SetParameter("AcLocationID", strLocation)
            Dim dtTemplateAs As DataTable = sc.ExecuteDataTable(eRscMaster)

            ' On a failed read nothing local is touched in the add-on stage.
            If eRscMaster.Count = 0 Then
                ' elTmp receives each local call's own errors so they can be appended to
                ' eRscMaster without replacing what it already holds.
                Dim elTmp As New SmartAccErrMsgList
                If dtTemplateAs.Rows.Count = 0 Then
                    ' With no template assigned to the location, all five local add-on tables are
                    ' emptied whatever IsFreshDownloadAll says. The returned list replaces
                    ' eRscMaster.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateAs;Truncate Table AcPOSAddOnMenuTemplateD;Truncate Table AcPOSAddOnMenuTemplateM;Truncate Table AcPOSAddOnMenuD;Truncate Table AcPOSAddOnMenuM").Result
                Else
                    ' Template headers used by at least one assignment for this location; Exists
                    ' keeps each header once even when several assignments point to it.
                    sc = New SmartCommand("Select a.* From AcPOSAddOnMenuTemplateM a Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs b Where a.AcPOSAddOnMenuTemplateMID = b.AcPOSAddOnMenuTemplateMID And b.AcLocationID = @AcLocationID#s)")
                    sc.SetParameter("AcLocationID", strLocation)
                    Dim dtTemplateM As DataTable = sc.ExecuteDataTable(eRscMaster)

                    ' Template detail rows that belong to those same headers.
                    sc = New SmartCommand("Select a.* From AcPOSAddOnMenuTemplateD a Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs b Where a.AcPOSAddOnMenuTemplateMID = b.AcPOSAddOnMenuTemplateMID And b.AcLocationID = @AcLocationID#s)")
                    sc.SetParameter("AcLocationID", strLocation)
                    Dim dtTemplateD As DataTable = sc.ExecuteDataTable(eRscMaster)

                    ' This joins through template details, so a menu header appears once for each
                    ' template detail that uses it: two templates both using menu X give X twice
                    ' in dtM. The upsert below tolerates that, because the second pass for X takes
                    ' the Update branch.
                    sc = New SmartCommand("Select a.* From AcPOSAddOnMenuM a Join AcPOSAddOnMenuTemplateD b On a.AcPOSAddOnMenuMID = b.AcPOSAddOnMenuMID Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs c Where b.AcPOSAddOnMenuTemplateMID = c.AcPOSAddOnMenuTemplateMID And c.AcLocationID = @AcLocationID#s)")
                    sc.SetParameter("AcLocationID", strLocation)
                    Dim dtM As DataTable = sc.ExecuteDataTable(eRscMaster)

                    ' Same join for menu detail rows, so duplicates arise in the same way and are
                    ' absorbed in the same way by the detail upsert.
                    sc = New SmartCommand("Select a.* From AcPOSAddOnMenuD a Join AcPOSAddOnMenuTemplateD b On a.AcPOSAddOnMenuMID = b.AcPOSAddOnMenuMID Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs c Where b.AcPOSAddOnMenuTemplateMID = c.AcPOSAddOnMenuTemplateMID And c.AcLocationID = @AcLocationID#s)")
                    sc.SetParameter("AcLocationID", strLocation)
                    Dim dtD As DataTable = sc.ExecuteDataTable(eRscMaster)
                    ' Reconciliation runs only when all four reads succeeded, so a partial source
                    ' read never leads to local deletes.
                    If eRscMaster.Count = 0 Then
                        Dim oscClientSocket As SmartSQLClientCommand

                        ' Fresh mode empties the local master table before reloading it; the
                        ' returned list replaces eRscMaster.
                        If IsFreshDownloadAll = True Then
                            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuM").Result
                        Else
                            ' Incremental mode reads every local master ID so that ones the source
                            ' no longer delivers can be removed.
                            oscClientSocket = New SmartSQLClientCommand("Select AcPOSAddOnMenuMID From AcPOSAddOnMenuM")
                            Dim dtClient As DataTable = oscClientSocket.ExecuteDataTable()
                            For Each drClient As DataRow In dtClient.Rows
                                ' Single quotes are doubled so the value stays one literal in the
                                ' DataTable.Select filter: an ID A'B becomes 'A''B'. Zero matches
                                ' means this location's source data no longer contains the menu.
                                If dtM.Select("AcPOSAddOnMenuMID='" + drClient(0).ToString.Replace("'", "''") + "'").Length = 0 Then
                                    ' Same quoting for the SQL literal in the delete. A failed
                                    ' delete is appended to eRscMaster and the loop goes on with
                                    ' the next ID.
                                    elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuM Where AcPOSAddOnMenuMID='" + drClient(0).ToString.Replace("'", "''") + "'").Result
                                    If elTmp.Count > 0 Then
                                        eRscMaster.Add(elTmp.Text)
                                    End If
                                End If
                            Next
                        End If

                        ' Its column order must match the order of the Values list in the insert
                        ' below.
                        Const lstMasterColumnList As String = "AcPOSAddOnMenuMID,AcPOSAddOnMenuMDesc,AcCompanyID,EffectiveFrom,EffectiveTo,IsActive,CreateBy,CreateDate,EditBy,EditDate,Stamp"
                        ' One command serves every row: SetParameter replaces the values on each
                        ' pass and GenerateScript renders the script with the current values. If
                        ' the key is missing it inserts, otherwise it updates by key, so rerunning
                        ' the stage or meeting duplicate rows leads to the same final row.
                        Dim oscInsUpd As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuM Where AcPOSAddOnMenuMID = @AcPOSAddOnMenuMID#s) " +
                                                        "Begin " +
                                                        "Insert Into AcPOSAddOnMenuM(" + lstMasterColumnList + ") Values(@AcPOSAddOnMenuMID#s,@AcPOSAddOnMenuMDesc#s,@AcCompanyID#s,@EffectiveFrom#d,@EffectiveTo#d,@IsActive#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s)" +
                                                        "End " +
                                                        "Else " +
                                                        "Begin " +
                                                        "Update AcPOSAddOnMenuM Set AcPOSAddOnMenuMDesc=@AcPOSAddOnMenuMDesc#s,AcCompanyID=@AcCompanyID#s,EffectiveFrom=@EffectiveFrom#d,EffectiveTo=@EffectiveTo#d,IsActive=@IsActive#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuMID=@AcPOSAddOnMenuMID#s " +
                                                        "End")

                        ' Every source row is written, changed or not. CDate throws on a DBNull
                        ' value, which ends the whole method, so the date columns must be filled
                        ' in the source.
                        For Each drMaster As DataRow In dtM.Rows
                            oscInsUpd.SetParameter("AcPOSAddOnMenuMID", drMaster("AcPOSAddOnMenuMID").ToString)
                            oscInsUpd.SetParameter("AcPOSAddOnMenuMDesc", drMaster("AcPOSAddOnMenuMDesc").ToString)
                            oscInsUpd.SetParameter("AcCompanyID", drMaster("AcCompanyID").ToString)
                            oscInsUpd.SetParameter("EffectiveFrom", CDate(drMaster("EffectiveFrom")))
                            oscInsUpd.SetParameter("EffectiveTo", CDate(drMaster("EffectiveTo")))
                            oscInsUpd.SetParameter("IsActive", drMaster("IsActive").ToString)
                            oscInsUpd.SetParameter("CreateBy", drMaster("CreateBy").ToString)
                            oscInsUpd.SetParameter("CreateDate", CDate(drMaster("CreateDate")))
                            oscInsUpd.SetParameter("EditBy", drMaster("EditBy").ToString)
                            oscInsUpd.SetParameter("EditDate", CDate(drMaster("EditDate")))
                            oscInsUpd.SetParameter("Stamp", drMaster("Stamp").ToString)
                            ' A failure on one row is appended and the loop keeps going, so the
                            ' other rows are still written.
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(oscInsUpd.GenerateScript(oscInsUpd.SQL)).Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Next

                        ' Details are handled after their masters, using the same truncate or
                        ' delete-missing pattern.
                        If IsFreshDownloadAll = True Then
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuD").Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Else
                            ' Reads every local detail ID to compare it against dtD.
                            oscClientSocket = New SmartSQLClientCommand("Select AcPOSAddOnMenuDID From AcPOSAddOnMenuD")
                            Dim dtClient As DataTable = oscClientSocket.ExecuteDataTable()
                            For Each drClient As DataRow In dtClient.Rows
                                ' The same quote doubling as in the master check; IDs missing from
                                ' dtD are deleted locally.
                                If dtD.Select("AcPOSAddOnMenuDID='" + drClient(0).ToString.Replace("'", "''") + "'").Length = 0 Then
                                    elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuD Where AcPOSAddOnMenuDID='" + drClient(0).ToString.Replace("'", "''") + "'").Result
                                    If elTmp.Count > 0 Then
                                        eRscMaster.Add(elTmp.Text)
                                    End If
                                End If
                            Next
                        End If

                        ' Its column order must match the order of the Values list in the detail
                        ' insert.
                        Const lstDetailColumnList As String = "AcPOSAddOnMenuDID,AcPOSAddOnMenuMID,ItemNo,ItemDisplaySeq,AcCompanyID,AcStockID,AcStockUOMID,IsUseStockPOSPrice,AddOnMenuPrice,AddOnMenuStockDescription,MinimumQuantity,IsEnableMaximumQuantity,MaximumQuantity,IsEnableChangeQuantity,CreateBy,CreateDate,EditBy,EditDate,Stamp"
                        ' The Update branch also rewrites AcPOSAddOnMenuMID, so a detail that
                        ' moved to another master in the source moves here too.
                        oscInsUpd = New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuD Where AcPOSAddOnMenuDID = @AcPOSAddOnMenuDID#s) " +
                                                "Begin " +
                                                "Insert Into AcPOSAddOnMenuD(" + lstDetailColumnList + ") Values(@AcPOSAddOnMenuDID#s,@AcPOSAddOnMenuMID#s,@ItemNo#s,@ItemDisplaySeq#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@IsUseStockPOSPrice#s,@AddOnMenuPrice#n,@AddOnMenuStockDescription#s,@MinimumQuantity#n,@IsEnableMaximumQuantity#s,@MaximumQuantity#n,@IsEnableChangeQuantity#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s)" +
                                                "End " +
                                                "Else " +
                                                "Begin " +
                                                "Update AcPOSAddOnMenuD Set AcPOSAddOnMenuMID=@AcPOSAddOnMenuMID#s,ItemNo=@ItemNo#s,ItemDisplaySeq=@ItemDisplaySeq#s,AcCompanyID=@AcCompanyID#s,AcStockID=@AcStockID#s,AcStockUOMID=@AcStockUOMID#s,IsUseStockPOSPrice=@IsUseStockPOSPrice#s,AddOnMenuPrice=@AddOnMenuPrice#n,AddOnMenuStockDescription=@AddOnMenuStockDescription#s,MinimumQuantity=@MinimumQuantity#n,IsEnableMaximumQuantity=@IsEnableMaximumQuantity#s,MaximumQuantity=@MaximumQuantity#n,IsEnableChangeQuantity=@IsEnableChangeQuantity#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#n Where AcPOSAddOnMenuDID=@AcPOSAddOnMenuDID#s " +
                                                "End")

                        ' Numeric columns are passed in their string form, like the text columns;
                        ' only the two dates go through CDate.
                        For Each dr As DataRow In dtD.Rows
                            oscInsUpd.SetParameter("AcPOSAddOnMenuDID", dr("AcPOSAddOnMenuDID").ToString)
                            oscInsUpd.SetParameter("AcPOSAddOnMenuMID", dr("AcPOSAddOnMenuMID").ToString)
                            oscInsUpd.SetParameter("ItemNo", dr("ItemNo").ToString)
                            oscInsUpd.SetParameter("ItemDisplaySeq", dr("ItemDisplaySeq").ToString)
                            oscInsUpd.SetParameter("AcCompanyID", dr("AcCompanyID").ToString)
                            oscInsUpd.SetParameter("AcStockID", dr("AcStockID").ToString)
                            oscInsUpd.SetParameter("AcStockUOMID", dr("AcStockUOMID").ToString)
                            oscInsUpd.SetParameter("IsUseStockPOSPrice", dr("IsUseStockPOSPrice").ToString)
                            oscInsUpd.SetParameter("AddOnMenuPrice", dr("AddOnMenuPrice").ToString)
                            oscInsUpd.SetParameter("AddOnMenuStockDescription", dr("AddOnMenuStockDescription").ToString)
                            oscInsUpd.SetParameter("MinimumQuantity", dr("MinimumQuantity").ToString)
                            oscInsUpd.SetParameter("IsEnableMaximumQuantity", dr("IsEnableMaximumQuantity").ToString)
                            oscInsUpd.SetParameter("MaximumQuantity", dr("MaximumQuantity").ToString)
                            oscInsUpd.SetParameter("IsEnableChangeQuantity", dr("IsEnableChangeQuantity").ToString)
                            oscInsUpd.SetParameter("CreateBy", dr("CreateBy").ToString)
                            oscInsUpd.SetParameter("CreateDate", CDate(dr("CreateDate")))
                            oscInsUpd.SetParameter("EditBy", dr("EditBy").ToString)
                            oscInsUpd.SetParameter("EditDate", CDate(dr("EditDate")))
                            oscInsUpd.SetParameter("Stamp", dr("Stamp").ToString)
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(oscInsUpd.GenerateScript(oscInsUpd.SQL)).Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Next

                        ' Template headers follow, with the same truncate or delete-missing
                        ' pattern.
                        If IsFreshDownloadAll = True Then
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateM").Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Else
                            ' Local template header IDs absent from dtTemplateM are deleted,
                            ' including headers no longer assigned to this location.
                            oscClientSocket = New SmartSQLClientCommand("Select AcPOSAddOnMenuTemplateMID From AcPOSAddOnMenuTemplateM")
                            Dim dtClient As DataTable = oscClientSocket.ExecuteDataTable()
                            For Each drClient As DataRow In dtClient.Rows
                                If dtTemplateM.Select("AcPOSAddOnMenuTemplateMID='" + drClient(0).ToString.Replace("'", "''") + "'").Length = 0 Then
                                    elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuTemplateM Where AcPOSAddOnMenuTemplateMID='" + drClient(0).ToString.Replace("'", "''") + "'").Result
                                    If elTmp.Count > 0 Then
                                        eRscMaster.Add(elTmp.Text)
                                    End If
                                End If
                            Next
                        End If

                        ' Upsert keyed on AcPOSAddOnMenuTemplateMID with the same insert-or-update
                        ' shape as the menu tables.
                        Dim oscInsUpdTemplateM As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuTemplateM Where AcPOSAddOnMenuTemplateMID = @AcPOSAddOnMenuTemplateMID#s) " +
                                                        "Begin " +
                                                        "Insert Into AcPOSAddOnMenuTemplateM(AcPOSAddOnMenuTemplateMID,AcPOSAddOnMenuTemplateMDesc,AcCompanyID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcPOSAddOnMenuTemplateMID#s,@AcPOSAddOnMenuTemplateMDesc#s,@AcCompanyID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s) " +
                                                        "End " +
                                                        "Else " +
                                                        "Begin " +
                                                        "Update AcPOSAddOnMenuTemplateM Set AcPOSAddOnMenuTemplateMDesc=@AcPOSAddOnMenuTemplateMDesc#s,AcCompanyID=@AcCompanyID#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuTemplateMID=@AcPOSAddOnMenuTemplateMID#s " +
                                                        "End")
                        ' dtTemplateM holds each header once because of the Exists filter, so each
                        ' header takes exactly one upsert here.
                        For Each dr As DataRow In dtTemplateM.Rows
                            oscInsUpdTemplateM.SetParameter("AcPOSAddOnMenuTemplateMID", dr("AcPOSAddOnMenuTemplateMID").ToString)
                            oscInsUpdTemplateM.SetParameter("AcPOSAddOnMenuTemplateMDesc", dr("AcPOSAddOnMenuTemplateMDesc").ToString)
                            oscInsUpdTemplateM.SetParameter("AcCompanyID", dr("AcCompanyID").ToString)
                            oscInsUpdTemplateM.SetParameter("CreateBy", dr("CreateBy").ToString)
                            oscInsUpdTemplateM.SetParameter("CreateDate", CDate(dr("CreateDate")))
                            oscInsUpdTemplateM.SetParameter("EditBy", dr("EditBy").ToString)
                            oscInsUpdTemplateM.SetParameter("EditDate", CDate(dr("EditDate")))
                            oscInsUpdTemplateM.SetParameter("Stamp", dr("Stamp").ToString)
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(oscInsUpdTemplateM.GenerateScript(oscInsUpdTemplateM.SQL)).Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Next

                        ' Template details next, with the same truncate or delete-missing pattern.
                        If IsFreshDownloadAll = True Then
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateD").Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Else
                            ' Local template detail IDs not found in dtTemplateD are deleted.
                            oscClientSocket = New SmartSQLClientCommand("Select AcPOSAddOnMenuTemplateDID From AcPOSAddOnMenuTemplateD")
                            Dim dtClient As DataTable = oscClientSocket.ExecuteDataTable()
                            For Each drClient As DataRow In dtClient.Rows
                                If dtTemplateD.Select("AcPOSAddOnMenuTemplateDID='" + drClient(0).ToString.Replace("'", "''") + "'").Length = 0 Then
                                    elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuTemplateD Where AcPOSAddOnMenuTemplateDID='" + drClient(0).ToString.Replace("'", "''") + "'").Result
                                    If elTmp.Count > 0 Then
                                        eRscMaster.Add(elTmp.Text)
                                    End If
                                End If
                            Next
                        End If

                        ' The template detail also keeps a copy of the menu ID and description,
                        ' which the Update branch refreshes along with the other columns.
                        Dim oscInsUpdTemplateD As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuTemplateD Where AcPOSAddOnMenuTemplateDID = @AcPOSAddOnMenuTemplateDID#s) " +
                                                        "Begin " +
                                                        "Insert Into AcPOSAddOnMenuTemplateD(AcPOSAddOnMenuTemplateDID,AcPOSAddOnMenuTemplateMID,ItemNo,ItemDisplaySeq,AcPOSAddOnMenuMID,AcPOSAddOnMenuMDesc,EffectiveFrom,EffectiveTo,IsActive,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcPOSAddOnMenuTemplateDID#s,@AcPOSAddOnMenuTemplateMID#s,@ItemNo#s,@ItemDisplaySeq#s,@AcPOSAddOnMenuMID#s,@AcPOSAddOnMenuMDesc#s,@EffectiveFrom#d,@EffectiveTo#d,@IsActive#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s) " +
                                                        "End " +
                                                        "Else " +
                                                        "Begin " +
                                                        "Update AcPOSAddOnMenuTemplateD Set AcPOSAddOnMenuTemplateMID=@AcPOSAddOnMenuTemplateMID#s,ItemNo=@ItemNo#s,ItemDisplaySeq=@ItemDisplaySeq#s,AcPOSAddOnMenuMID=@AcPOSAddOnMenuMID#s,AcPOSAddOnMenuMDesc=@AcPOSAddOnMenuMDesc#s,EffectiveFrom=@EffectiveFrom#d,EffectiveTo=@EffectiveTo#d,IsActive=@IsActive#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuTemplateDID=@AcPOSAddOnMenuTemplateDID#s " +
                                                        "End")
                        For Each dr As DataRow In dtTemplateD.Rows
                            oscInsUpdTemplateD.SetParameter("AcPOSAddOnMenuTemplateDID", dr("AcPOSAddOnMenuTemplateDID").ToString)
                            oscInsUpdTemplateD.SetParameter("AcPOSAddOnMenuTemplateMID", dr("AcPOSAddOnMenuTemplateMID").ToString)
                            oscInsUpdTemplateD.SetParameter("ItemNo", dr("ItemNo").ToString)
                            oscInsUpdTemplateD.SetParameter("ItemDisplaySeq", dr("ItemDisplaySeq").ToString)
                            oscInsUpdTemplateD.SetParameter("AcPOSAddOnMenuMID", dr("AcPOSAddOnMenuMID").ToString)
                            oscInsUpdTemplateD.SetParameter("AcPOSAddOnMenuMDesc", dr("AcPOSAddOnMenuMDesc").ToString)
                            oscInsUpdTemplateD.SetParameter("EffectiveFrom", CDate(dr("EffectiveFrom")))
                            oscInsUpdTemplateD.SetParameter("EffectiveTo", CDate(dr("EffectiveTo")))
                            oscInsUpdTemplateD.SetParameter("IsActive", dr("IsActive").ToString)
                            oscInsUpdTemplateD.SetParameter("CreateBy", dr("CreateBy").ToString)
                            oscInsUpdTemplateD.SetParameter("CreateDate", CDate(dr("CreateDate")))
                            oscInsUpdTemplateD.SetParameter("EditBy", dr("EditBy").ToString)
                            oscInsUpdTemplateD.SetParameter("EditDate", CDate(dr("EditDate")))
                            oscInsUpdTemplateD.SetParameter("Stamp", dr("Stamp").ToString)
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(oscInsUpdTemplateD.GenerateScript(oscInsUpdTemplateD.SQL)).Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Next

                        ' Assignments are reconciled last, after everything they refer to has been
                        ' written.
                        If IsFreshDownloadAll = True Then
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateAs").Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Else
                            oscClientSocket = New SmartSQLClientCommand("Select AcPOSAddOnMenuTemplateAsID From AcPOSAddOnMenuTemplateAs")
                            Dim dtClient As DataTable = oscClientSocket.ExecuteDataTable()
                            For Each drClient As DataRow In dtClient.Rows
                                ' dtTemplateAs holds only this location's assignments, so any
                                ' local assignment for another location is deleted here.
                                If dtTemplateAs.Select("AcPOSAddOnMenuTemplateAsID='" + drClient(0).ToString.Replace("'", "''") + "'").Length = 0 Then
                                    elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuTemplateAs Where AcPOSAddOnMenuTemplateAsID='" + drClient(0).ToString.Replace("'", "''") + "'").Result
                                    If elTmp.Count > 0 Then
                                        eRscMaster.Add(elTmp.Text)
                                    End If
                                End If
                            Next
                        End If

                        ' Upsert keyed on AcPOSAddOnMenuTemplateAsID; location, terminal and
                        ' template header are all rewritten on update.
                        Dim oscInsUpdTemplateAs As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuTemplateAs Where AcPOSAddOnMenuTemplateAsID = @AcPOSAddOnMenuTemplateAsID#s) " +
                                                "Begin " +
                                                "Insert Into AcPOSAddOnMenuTemplateAs(AcPOSAddOnMenuTemplateAsID,AcLocationID,AcTerminalID,AcPOSAddOnMenuTemplateMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcPOSAddOnMenuTemplateAsID#s,@AcLocationID#s,@AcTerminalID#s,@AcPOSAddOnMenuTemplateMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s) " +
                                                "End " +
                                                "Else " +
                                                "Begin " +
                                                "Update AcPOSAddOnMenuTemplateAs Set AcLocationID=@AcLocationID#s,AcTerminalID=@AcTerminalID#s,AcPOSAddOnMenuTemplateMID=@AcPOSAddOnMenuTemplateMID#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuTemplateAsID=@AcPOSAddOnMenuTemplateAsID#s " +
                                                "End")
                        ' Every assignment row read at the start of the stage is written back
                        ' locally.
                        For Each dr As DataRow In dtTemplateAs.Rows
                            oscInsUpdTemplateAs.SetParameter("AcPOSAddOnMenuTemplateAsID", dr("AcPOSAddOnMenuTemplateAsID").ToString)
                            oscInsUpdTemplateAs.SetParameter("AcLocationID", dr("AcLocationID").ToString)
                            oscInsUpdTemplateAs.SetParameter("AcTerminalID", dr("AcTerminalID").ToString)
                            oscInsUpdTemplateAs.SetParameter("AcPOSAddOnMenuTemplateMID", dr("AcPOSAddOnMenuTemplateMID").ToString)
                            oscInsUpdTemplateAs.SetParameter("CreateBy", dr("CreateBy").ToString)
                            oscInsUpdTemplateAs.SetParameter("CreateDate", CDate(dr("CreateDate")))
                            oscInsUpdTemplateAs.SetParameter("EditBy", dr("EditBy").ToString)
                            oscInsUpdTemplateAs.SetParameter("EditDate", CDate(dr("EditDate")))
                            oscInsUpdTemplateAs.SetParameter("Stamp", dr("Stamp").ToString)
                            elTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(oscInsUpdTemplateAs.GenerateScript(oscInsUpdTemplateAs.SQL)).Result
                            If elTmp.Count > 0 Then
                                eRscMaster.Add(elTmp.Text)
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' Set only for versions new enough to have the company menu settings table; it widens the
        ' change check below and gates the settings stage further down.
        Dim blnEnhancedPOSMenuSection As Boolean = False
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.3 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0005" Then
            blnEnhancedPOSMenuSection = True
        End If

        ' Only incremental runs check for changes; a fresh download always goes on to rebuild
        ' everything.
        If IsFreshDownloadAll = False Then
            Dim sbSynchronizeList As New StringBuilder
            ' Gives one row with value 1 when any joined menu, category, item placement or company
            ' row for the location has an EditDate after the SyncDate stored for this client
            ' socket under POSMenu, and no rows otherwise. With no SyncDate row the subquery
            ' yields NULL, every comparison is unknown, and no row comes back.
            sbSynchronizeList.AppendLine("Select Distinct 1 As rCount")
            sbSynchronizeList.AppendLine("From AcPOSMenu pm Join AcPOSMenuCategoryAs cat On pm.AcPOSMenuID=cat.AcPOSMenuID And pm.AcCompanyID=cat.AcCompanyID")
            sbSynchronizeList.AppendLine("Join AcPOSMenuCategoryItemAs item On cat.AcPOSMenuCategoryAsID=item.AcPOSMenuCategoryAsID")
            sbSynchronizeList.AppendLine("Join AcPOSMenuCompany com On com.AcPOSMenuID=pm.AcPOSMenuID")
            If blnEnhancedPOSMenuSection = True Then
                ' The left join keeps menus whose company has no settings row; settings are
                ' matched to the location through AcLocation by company.
                sbSynchronizeList.AppendLine("Left Join (select a.*, b.AcLocationID  from AcPOSMenuCompanySystemSetting a left join  AcLocation b on a.AcCompanyID= b.AcCompanyID) coms on coms.AcCompanyID = com.AcCompanyID and coms.AcLocationID = com.AcLocationID")
            End If
            sbSynchronizeList.AppendLine("Where com.AcLocationID=@AcLocationID#s")
            sbSynchronizeList.AppendLine("And (pm.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            sbSynchronizeList.AppendLine("Or cat.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            sbSynchronizeList.AppendLine("Or item.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            sbSynchronizeList.AppendLine("Or com.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            ' When the flag is off, IIf yields an empty string and only a blank line is added, so
            ' the SQL stays valid.
            sbSynchronizeList.AppendLine(IIf(blnEnhancedPOSMenuSection = True, "Or coms.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')", ""))
            sbSynchronizeList.AppendLine(")")

            Dim sca As New SmartCommand(sbSynchronizeList.ToString)
            sca.SetParameter("AcLocationID", strLocation)
            sca.SetParameter("AcClientSocketID", AcClientSocketID)
            Dim dt As DataTable = sca.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                ' Nothing changed since the last sync: the bar is shown as complete and the method
                ' returns, skipping the settings and menu stages and the End log entry.
                If dt.Rows.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                    Return
                End If
            Else
                ' A failed check also shows the bar as complete and returns early, leaving the
                ' error in eRscMaster for the caller.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                Return
            End If
        End If

        ' Same version test as the flag above; it gates the company settings stage.
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.3 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0005" Then
            ' The Where on b.AcLocationID drops rows the left join left unmatched, so only
            ' settings for the company that owns this location come back.
            Dim sc As New SmartCommand("select a.* from AcPOSMenuCompanySystemSetting a left join  AcLocation b on a.AcCompanyID= b.AcCompanyID where b.AcLocationID= @AcLocationID#s")
            sc.SetParameter("AcLocationID", strLocation)
            Dim dtSystemSetting As DataTable = sc.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                ' Position is reset before the maximum changes, so the bar starts from zero for
                ' this stage.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSystemSetting.Rows.Count)
                ' Local settings are emptied first, so the loop below rebuilds the table from
                ' dtSystemSetting alone.
                SmartSQLClient.Instance.ExecuteNonQuery("Truncate Table AcPOSMenuCompanySystemSetting")
                For Each dr As DataRow In dtSystemSetting.Rows
                    ' Advancing before the call means the bar shows the row now being written.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim sqlCmdM As New SqlClient.SqlCommand
                    sqlCmdM.CommandType = CommandType.StoredProcedure
                    sqlCmdM.CommandText = "pfSyncAcPOSMenuCompanySystemSettingAddNewUpdateExists"
                    ' Using disposes each per-row command once its call has finished.
                    Using cmdM As SqlClient.SqlCommand = sqlCmdM
                        cmdM.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID")
                        cmdM.Parameters.Add("@POSMenuRowPerPage", SqlDbType.Int).Value = dr("POSMenuRowPerPage")
                        cmdM.Parameters.Add("@POSMenuColumnPerPage", SqlDbType.Int).Value = dr("POSMenuColumnPerPage")
                        cmdM.Parameters.Add("@POSMenuItemFontSize", SqlDbType.Decimal).Value = dr("POSMenuItemFontSize")
                        cmdM.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                        cmdM.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                        cmdM.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                        cmdM.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                        ' The font type parameter is sent only to versions whose procedure takes
                        ' it.
                        If (SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.2 Build 0000 Hotfix 0003") Then
                            cmdM.Parameters.Add("@POSMenuItemFontType", SqlDbType.NVarChar).Value = dr("POSMenuItemFontType")
                        End If
                        Dim lstTmp As New SmartAccErrMsgList
                        lstTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdM).Result
                        If lstTmp.Count > 0 Then
                            eRscMaster.Add(lstTmp.Text)
                        End If
                    End Using
                Next
            End If

            ' Second pass over the local table: any company whose settings are not in
            ' dtSystemSetting is deleted.
            Dim orSystemSetting As SmartSQLClientCommand = New SmartSQLClientCommand("select * from AcPOSMenuCompanySystemSetting")
            Dim dtSystemSettingClient As DataTable = orSystemSetting.ExecuteDataTable(eRscMaster)
            ' Runs only if eRscMaster is still empty after the local read, so an earlier error
            ' skips this pass.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSystemSettingClient.Rows.Count)
                For Each drClient As DataRow In dtSystemSettingClient.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Used only to render a filter expression; GenerateScript yields the text that
                    ' is then applied with DataTable.Select to the source rows.
                    Dim scaSystemSetting As New SmartCommand("AcCompanyID=@AcCompanyID#s")
                    scaSystemSetting.SetParameter("AcCompanyID", drClient("AcCompanyID").ToString)
                    Dim drsSystemSetting As DataRow() = dtSystemSetting.Select(scaSystemSetting.GenerateScript(scaSystemSetting.SQL, False))
                    If drsSystemSetting.Length = 0 Then
                        Dim osc As New SmartSQLClientCommand("Delete From AcPOSMenuCompanySystemSetting Where AcCompanyID=@AcCompanyID#s")
                        osc.SetParameter("AcCompanyID", drClient("AcCompanyID").ToString)
                        Dim lstTmp As New SmartAccErrMsgList
                        lstTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(osc.GenerateScript(osc.SQL)).Result
                        If lstTmp.Count > 0 Then
                            eRscMaster.Add(lstTmp.Text)
                        End If
                    End If
                Next
            End If
        End If

        ' Menu stage; reached on every fresh run, and on incremental runs only after the change
        ' check found something. The result is kept in dtServerData.
        Dim scPosCategory As New SmartCommand("Exec pfSyncAcPosMenuCompanySelect @AcLocationID#s")
        scPosCategory.SetParameter("AcLocationID", strLocation)
        dtServerData = scPosCategory.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            ' With source menus present, each of the four local tables is truncated and refilled
            ' row by row; with none, the else branch below clears the local menu tables.
            If dtServerData.Rows.Count > 0 Then
                ' The truncate result replaces eRscMaster.
                eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenu").Result

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
                For Each dr As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim sqlCmdM As New SqlClient.SqlCommand
                    sqlCmdM.CommandType = CommandType.StoredProcedure
                    sqlCmdM.CommandText = "pfSyncAcPOSMenuInsert"
                    Using cmdM As SqlClient.SqlCommand = sqlCmdM
                        ' Procedure parameter names differ from the source columns: @Code takes
                        ' AcPOSMenuID and @Description takes AcPOSMenuDesc.
                        cmdM.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr("AcPOSMenuID")
                        cmdM.Parameters.Add("@Description", SqlDbType.NVarChar).Value = dr("AcPOSMenuDesc")
                        Dim lstTmp As New SmartAccErrMsgList
                        lstTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdM).Result
                        If lstTmp.Count > 0 Then
                            eRscMaster.Add(lstTmp.Text)
                        End If
                    End Using
                Next

                Dim posMenuCategory As DataTable
                ' scPosCategory is reused: the SQL is replaced and the location parameter set
                ' again before each read.
                scPosCategory.SQL = "Exec pfSyncAcPosMenuCategorySelect @AcLocationID#s"
                scPosCategory.SetParameter("AcLocationID", strLocation)
                posMenuCategory = scPosCategory.ExecuteDataTable(eRscMaster)
                ' Categories are rebuilt only if eRscMaster is empty after this read.
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posMenuCategory.Rows.Count)
                    ' Truncated after the bar is set up; the result replaces eRscMaster.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenuCategory").Result
                    For Each dr As DataRow In posMenuCategory.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        Dim sqlCmdM As New SqlClient.SqlCommand
                        sqlCmdM.CommandType = CommandType.StoredProcedure
                        sqlCmdM.CommandText = "pfSyncAcPOSMenuCategoryInsert"
                        Using cmdM As SqlClient.SqlCommand = sqlCmdM
                            cmdM.Parameters.Add("@AcPOSMenuCategoryID", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryID")
                            cmdM.Parameters.Add("@AcPOSMenuCategoryDesc", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryDesc")
                            cmdM.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                            cmdM.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                            cmdM.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                            cmdM.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                            cmdM.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")
                            ' Title, description and image are sent only to versions whose
                            ' procedure takes them; the image goes through as binary.
                            If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0006" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0006" Then
                                cmdM.Parameters.Add("@MenuCategoryTitle", SqlDbType.NVarChar).Value = dr("MenuCategoryTitle")
                                cmdM.Parameters.Add("@MenuCategoryDescription", SqlDbType.NVarChar).Value = dr("MenuCategoryDescription")
                                cmdM.Parameters.Add("@MenuCategoryImage", SqlDbType.VarBinary).Value = dr("MenuCategoryImage")
                            End If
                            Dim lstTmp As New SmartAccErrMsgList
                            lstTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdM).Result
                            If lstTmp.Count > 0 Then
                                eRscMaster.Add(lstTmp.Text)
                            End If
                        End Using
                    Next
                End If

                ' Category placements for the location: which category sits on which page and
                ' position of each menu.
                scPosCategory.SQL = "Exec pfSyncAcPosMenuCategoryAsSelect @AcLocationID#s"
                scPosCategory.SetParameter("AcLocationID", strLocation)
                posMenuCategory = scPosCategory.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posMenuCategory.Rows.Count)
                    ' Local placements are cleared before reinsertion; the result replaces
                    ' eRscMaster.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosCatMenu").Result
                    For Each dr As DataRow In posMenuCategory.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        Dim sqlCmdM As New SqlClient.SqlCommand
                        sqlCmdM.CommandType = CommandType.StoredProcedure
                        sqlCmdM.CommandText = "pfSyncAcPOSCatMenuInsert"
                        Using cmdM As SqlClient.SqlCommand = sqlCmdM
                            cmdM.Parameters.Add("@Menu", SqlDbType.NVarChar).Value = dr("AcPOSMenuID")
                            cmdM.Parameters.Add("@Page", SqlDbType.Int).Value = dr("MenuPageNumber")
                            cmdM.Parameters.Add("@Position", SqlDbType.Int).Value = dr("PositionInPage")
                            cmdM.Parameters.Add("@Category", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryID")
                            Dim lstTmp As New SmartAccErrMsgList
                            lstTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdM).Result
                            If lstTmp.Count > 0 Then
                                eRscMaster.Add(lstTmp.Text)
                            End If
                        End Using
                    Next
                End If

                ' Item placements for the location; each row places a stock barcode on a page and
                ' position within a menu category.
                scPosCategory.SQL = "Exec pfSyncAcPosMenuCategoryItemAsSelect @AcLocationID#s"
                scPosCategory.SetParameter("AcLocationID", strLocation)
                posMenuCategory = scPosCategory.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posMenuCategory.Rows.Count)
                    ' Local item placements are cleared before reinsertion; the result replaces
                    ' eRscMaster.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosItemMenu").Result
                    For Each dr As DataRow In posMenuCategory.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        Dim sqlCmdM As New SqlClient.SqlCommand
                        sqlCmdM.CommandType = CommandType.StoredProcedure
                        sqlCmdM.CommandText = "pfSyncAcPosItemMenuInsert"
                        Using cmdM As SqlClient.SqlCommand = sqlCmdM
                            cmdM.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = dr("StockBarcode")
                            cmdM.Parameters.Add("@Menu", SqlDbType.NVarChar).Value = dr("AcPOSMenuID")
                            cmdM.Parameters.Add("@Category", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryID")
                            cmdM.Parameters.Add("@Page", SqlDbType.Int).Value = dr("ItemPageNumber")
                            cmdM.Parameters.Add("@Position", SqlDbType.Int).Value = dr("ItemPositionInPage")
                            ' Section ID, description and display sequence are sent only to
                            ' versions whose procedure takes them.
                            If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.2 Build 0000 Hotfix 0000" Then
                                cmdM.Parameters.Add("@AcPOSMenuSectionID", SqlDbType.NVarChar).Value = dr("AcPOSMenuSectionID")
                                cmdM.Parameters.Add("@AcPOSMenuSectionDesc", SqlDbType.NVarChar).Value = dr("AcPOSMenuSectionDesc")
                                cmdM.Parameters.Add("@DisplaySeq", SqlDbType.Int).Value = dr("DisplaySeq")
                            End If
                            Dim lstTmp As New SmartAccErrMsgList
                            lstTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdM).Result
                            If lstTmp.Count > 0 Then
                                eRscMaster.Add(lstTmp.Text)
                            End If
                        End Using
                    Next
                End If
            Else
                ' The source has no menus for this location, so the local menus and both placement
                ' tables are emptied. The result replaces eRscMaster.
                eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenu;Truncate Table AcPosCatMenu;Truncate Table AcPosItemMenu").Result
            End If
        End If

        ' The End entry carries the collected error text when any errors remain; it is written
        ' only when the method runs through to this point.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Menu Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Menu Download", SyncProcessBatchID), "", "")
        End If
    End Sub
End Class
