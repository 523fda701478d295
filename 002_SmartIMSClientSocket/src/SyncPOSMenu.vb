' Downloads point-of-sale menu data for one location from the source read through SmartCommand and
' mirrors it into the local tables written through SmartSQLClient. The method runs in three
' stages. First comes an add-on menu block that is gated by version. Next, when not doing a full
' download, a change check compares edit dates with the last POSMenu sync date and may end the run
' early. Last, it reloads company settings, menus, categories, category placements and item
' placements. The ByRef error list eRscMaster is both the error sink and the gate: most stages
' proceed only while it is empty, so one failure skips every stage after it.
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Data.SqlClient
Imports SmartAccLibrary.SmartFtp
Imports SmartAccLibrary.SmartZip
''' <summary>
''' Relies on members of SmartSync that are used here: IsFreshDownloadAll, SyncProcessBatchID,
''' AcClientSocketID and the progress-bar helpers. Each instance carries one download mode, set by
''' the constructor.
''' </summary>
Public Class SyncPOSMenu
    Inherits SmartSync

    ''' <summary>
    ''' True makes every stage truncate its local tables and reload them, and skips the change
    ''' check. False keeps the local rows, removes those no longer in the source and first checks
    ''' whether anything changed since the last sync.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' eRscMaster collects errors for the whole run and is also the gate: most steps only run while
    ''' it is empty, so the caller should pass an empty list or the add-on block and the menu reload
    ''' are skipped.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' This pairs with the End entry at the bottom of the method; both are tagged with the
        ' batch id. The early exits after the change check return before that End entry, so those
        ' runs log only Start.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS Menu Download", SyncProcessBatchID), "", "")
        ' Every source query below is filtered by this location id, so the local tables end up
        ' holding only what this counter's location is assigned.
        Dim AcLocationID As String = SmartSQLClient.Instance().GetPOSCounterDownload()
        ' Versions are compared as strings, character by character from the left. So "2024.1 Build
        ' 0002" passes against "2024.1 Build 0001" because the last digit 2 sorts after 1. The
        ' result is only meaningful while both sides keep this same fixed layout.
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0001" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0001" Then
            ' These template assignment rows decide whether any add-on data applies to this
            ' location. The same table is reused later as the source set for pruning and upserting
            ' the local assignment table.
            Dim sqlSelect As New SmartCommand("Select * From AcPOSAddOnMenuTemplateAs Where AcLocationID=@AcLocationID#s")
            sqlSelect.SetParameter("AcLocationID", AcLocationID)
            ' A failed read adds its messages to eRscMaster, which the next check inspects before
            ' anything local is touched.
            Dim dtPOSAddOnMenuTemplateAs As DataTable = sqlSelect.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                Dim msgError As New SmartAccErrMsgList
                ' With no assignments for this location, all five local add-on tables are emptied.
                ' eRscMaster was empty at this point, so replacing it with the truncate's error
                ' list loses nothing.
                If dtPOSAddOnMenuTemplateAs.Rows.Count = 0 Then
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateAs;Truncate Table AcPOSAddOnMenuTemplateD;Truncate Table AcPOSAddOnMenuTemplateM;Truncate Table AcPOSAddOnMenuD;Truncate Table AcPOSAddOnMenuM").Result
                Else
                    ' The Exists filter returns each assigned template once, even when the
                    ' assignment table links it to this location several times.
                    Dim sqlSelectTemplateM As New SmartCommand("Select a.* From AcPOSAddOnMenuTemplateM a Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs b Where a.AcPOSAddOnMenuTemplateMID = b.AcPOSAddOnMenuTemplateMID And b.AcLocationID = @AcLocationID#s)")
                    sqlSelectTemplateM.SetParameter("AcLocationID", AcLocationID)
                    Dim dtPOSAddOnMenuTemplateM As DataTable = sqlSelectTemplateM.ExecuteDataTable(eRscMaster)
                    ' The detail lines of the same assigned templates, so the pruning below keeps
                    ' only lines of templates this location uses.
                    Dim sqlSelectTemplateD As New SmartCommand("Select a.* From AcPOSAddOnMenuTemplateD a Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs b Where a.AcPOSAddOnMenuTemplateMID = b.AcPOSAddOnMenuTemplateMID And b.AcLocationID = @AcLocationID#s)")
                    sqlSelectTemplateD.SetParameter("AcLocationID", AcLocationID)
                    Dim dtPOSAddOnMenuTemplateD As DataTable = sqlSelectTemplateD.ExecuteDataTable(eRscMaster)
                    ' The join runs through template lines, so a menu referenced by two lines
                    ' comes back twice. The upsert then writes it twice with the same values, and
                    ' the duplicate does not affect the Select-based pruning.
                    Dim sqlSelectMenuM As New SmartCommand("Select a.* From AcPOSAddOnMenuM a Join AcPOSAddOnMenuTemplateD b On a.AcPOSAddOnMenuMID = b.AcPOSAddOnMenuMID Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs c Where b.AcPOSAddOnMenuTemplateMID = c.AcPOSAddOnMenuTemplateMID And c.AcLocationID = @AcLocationID#s)")
                    sqlSelectMenuM.SetParameter("AcLocationID", AcLocationID)
                    Dim dtPOSAddOnMenuM As DataTable = sqlSelectMenuM.ExecuteDataTable(eRscMaster)
                    ' Same join as the menu header read. A menu used by several template lines
                    ' returns its detail rows once per line.
                    Dim sqlSelectMenuD As New SmartCommand("Select a.* From AcPOSAddOnMenuD a Join AcPOSAddOnMenuTemplateD b On a.AcPOSAddOnMenuMID = b.AcPOSAddOnMenuMID Where Exists(Select 1 From AcPOSAddOnMenuTemplateAs c Where b.AcPOSAddOnMenuTemplateMID = c.AcPOSAddOnMenuTemplateMID And c.AcLocationID = @AcLocationID#s)")
                    sqlSelectMenuD.SetParameter("AcLocationID", AcLocationID)
                    Dim dtPOSAddOnMenuD As DataTable = sqlSelectMenuD.ExecuteDataTable(eRscMaster)
                    ' Any of the four reads failing skips every write in the block. Pruning
                    ' against an incomplete source table would otherwise delete local rows that
                    ' still exist in the source.
                    If eRscMaster.Count = 0 Then
                        ' On a full download the local menu headers are emptied and then refilled
                        ' by the upsert loop below. eRscMaster is still empty here, so replacing
                        ' it is harmless.
                        If IsFreshDownloadAll = True Then
                            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuM").Result
                        Else
                            ' Incremental pruning reads every local header id, with no company or
                            ' location filter. It deletes each id missing from the source rows.
                            ' For example, local A, B and C against source A and C deletes only B.
                            Dim sqlSelectWithoutCompany As New SmartSQLClientCommand("Select AcPOSAddOnMenuMID From AcPOSAddOnMenuM")
                            Dim dtPOSAddOnMenuMLocalData As DataTable = sqlSelectWithoutCompany.ExecuteDataTable
                            For Each drTable As DataRow In dtPOSAddOnMenuMLocalData.Rows
                                ' A single quote is doubled for both the DataTable filter literal
                                ' and the T-SQL literal. An id O'K becomes 'O''K' in both places,
                                ' so one escape serves both.
                                If dtPOSAddOnMenuM.Select("AcPOSAddOnMenuMID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Length = 0 Then
                                    ' Each delete is its own statement, and .Result blocks until
                                    ' it finishes. A failure is added to eRscMaster, and the loop
                                    ' goes on with the next id.
                                    msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuM Where AcPOSAddOnMenuMID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Result
                                    If msgError.Count > 0 Then
                                        eRscMaster.Add(msgError.Text)
                                    End If
                                End If
                            Next
                        End If
                        ' The same command object serves every row. All parameters are set again
                        ' for each row before GenerateScript renders the text. The If Not Exists
                        ' branch inserts new ids and the Else branch updates existing ones, so
                        ' rerunning the download gives the same result.
                        Dim sqlInsertUpdate As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuM Where AcPOSAddOnMenuMID = @AcPOSAddOnMenuMID#s) Begin Insert Into AcPOSAddOnMenuM(AcPOSAddOnMenuMID,AcPOSAddOnMenuMDesc,AcCompanyID,EffectiveFrom,EffectiveTo,IsActive,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values(@AcPOSAddOnMenuMID#s,@AcPOSAddOnMenuMDesc#s,@AcCompanyID#s,@EffectiveFrom#d,@EffectiveTo#d,@IsActive#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s)End Else Begin Update AcPOSAddOnMenuM Set AcPOSAddOnMenuMDesc=@AcPOSAddOnMenuMDesc#s,AcCompanyID=@AcCompanyID#s,EffectiveFrom=@EffectiveFrom#d,EffectiveTo=@EffectiveTo#d,IsActive=@IsActive#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuMID=@AcPOSAddOnMenuMID#s End")
                        For Each drTable As DataRow In dtPOSAddOnMenuM.Rows
                            sqlInsertUpdate.SetParameter("AcPOSAddOnMenuMID", drTable.Item("AcPOSAddOnMenuMID").ToString)
                            sqlInsertUpdate.SetParameter("AcPOSAddOnMenuMDesc", drTable.Item("AcPOSAddOnMenuMDesc").ToString)
                            sqlInsertUpdate.SetParameter("AcCompanyID", drTable.Item("AcCompanyID").ToString)
                            ' CDate on a DBNull column value throws an InvalidCastException rather
                            ' than producing a date. So a source row with an empty date here ends
                            ' the whole method with an exception.
                            sqlInsertUpdate.SetParameter("EffectiveFrom", CDate(drTable.Item("EffectiveFrom")))
                            sqlInsertUpdate.SetParameter("EffectiveTo", CDate(drTable.Item("EffectiveTo")))
                            sqlInsertUpdate.SetParameter("IsActive", drTable.Item("IsActive").ToString)
                            sqlInsertUpdate.SetParameter("CreateBy", drTable.Item("CreateBy").ToString)
                            sqlInsertUpdate.SetParameter("CreateDate", CDate(drTable.Item("CreateDate")))
                            sqlInsertUpdate.SetParameter("EditBy", drTable.Item("EditBy").ToString)
                            sqlInsertUpdate.SetParameter("EditDate", CDate(drTable.Item("EditDate")))
                            sqlInsertUpdate.SetParameter("Stamp", drTable.Item("Stamp").ToString)
                            ' The parameterised text is rendered into a plain script and run
                            ' locally. A failed row is recorded, and the remaining rows still
                            ' upsert.
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlInsertUpdate.GenerateScript(sqlInsertUpdate.SQL)).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Next
                        ' Detail rows follow the same pattern as the headers: truncate on a full
                        ' download, otherwise delete local ids that are absent from the source
                        ' detail rows.
                        If IsFreshDownloadAll = True Then
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuD").Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Else
                            Dim sqlSelectWithoutCompany As New SmartSQLClientCommand("Select AcPOSAddOnMenuDID From AcPOSAddOnMenuD")
                            Dim dtPOSAddOnMenuDLocalData As DataTable = sqlSelectWithoutCompany.ExecuteDataTable
                            For Each drTable As DataRow In dtPOSAddOnMenuDLocalData.Rows
                                If dtPOSAddOnMenuD.Select("AcPOSAddOnMenuDID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Length = 0 Then
                                    msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuD Where AcPOSAddOnMenuDID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Result
                                    If msgError.Count > 0 Then
                                        eRscMaster.Add(msgError.Text)
                                    End If
                                End If
                            Next
                        End If
                        ' Keyed on the detail id alone, so a detail row that moves to another menu
                        ' header in the source is updated in place rather than duplicated.
                        Dim sqlInsertUpdateD As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuD Where AcPOSAddOnMenuDID = @AcPOSAddOnMenuDID#s) Begin Insert Into AcPOSAddOnMenuD(AcPOSAddOnMenuDID,AcPOSAddOnMenuMID,ItemNo,ItemDisplaySeq,AcCompanyID,AcStockID,AcStockUOMID,IsUseStockPOSPrice,AddOnMenuPrice,AddOnMenuStockDescription,MinimumQuantity,IsEnableMaximumQuantity,MaximumQuantity,IsEnableChangeQuantity,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values(@AcPOSAddOnMenuDID#s,@AcPOSAddOnMenuMID#s,@ItemNo#s,@ItemDisplaySeq#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@IsUseStockPOSPrice#s,@AddOnMenuPrice#n,@AddOnMenuStockDescription#s,@MinimumQuantity#n,@IsEnableMaximumQuantity#s,@MaximumQuantity#n,@IsEnableChangeQuantity#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s)End Else Begin Update AcPOSAddOnMenuD Set AcPOSAddOnMenuMID=@AcPOSAddOnMenuMID#s,ItemNo=@ItemNo#s,ItemDisplaySeq=@ItemDisplaySeq#s,AcCompanyID=@AcCompanyID#s,AcStockID=@AcStockID#s,AcStockUOMID=@AcStockUOMID#s,IsUseStockPOSPrice=@IsUseStockPOSPrice#s,AddOnMenuPrice=@AddOnMenuPrice#n,AddOnMenuStockDescription=@AddOnMenuStockDescription#s,MinimumQuantity=@MinimumQuantity#n,IsEnableMaximumQuantity=@IsEnableMaximumQuantity#s,MaximumQuantity=@MaximumQuantity#n,IsEnableChangeQuantity=@IsEnableChangeQuantity#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#n Where AcPOSAddOnMenuDID=@AcPOSAddOnMenuDID#s End")
                        For Each drTable As DataRow In dtPOSAddOnMenuD.Rows
                            sqlInsertUpdateD.SetParameter("AcPOSAddOnMenuDID", drTable.Item("AcPOSAddOnMenuDID").ToString)
                            sqlInsertUpdateD.SetParameter("AcPOSAddOnMenuMID", drTable.Item("AcPOSAddOnMenuMID").ToString)
                            sqlInsertUpdateD.SetParameter("ItemNo", drTable.Item("ItemNo").ToString)
                            sqlInsertUpdateD.SetParameter("ItemDisplaySeq", drTable.Item("ItemDisplaySeq").ToString)
                            sqlInsertUpdateD.SetParameter("AcCompanyID", drTable.Item("AcCompanyID").ToString)
                            sqlInsertUpdateD.SetParameter("AcStockID", drTable.Item("AcStockID").ToString)
                            sqlInsertUpdateD.SetParameter("AcStockUOMID", drTable.Item("AcStockUOMID").ToString)
                            sqlInsertUpdateD.SetParameter("IsUseStockPOSPrice", drTable.Item("IsUseStockPOSPrice").ToString)
                            sqlInsertUpdateD.SetParameter("AddOnMenuPrice", drTable.Item("AddOnMenuPrice").ToString)
                            sqlInsertUpdateD.SetParameter("AddOnMenuStockDescription", drTable.Item("AddOnMenuStockDescription").ToString)
                            sqlInsertUpdateD.SetParameter("MinimumQuantity", drTable.Item("MinimumQuantity").ToString)
                            sqlInsertUpdateD.SetParameter("IsEnableMaximumQuantity", drTable.Item("IsEnableMaximumQuantity").ToString)
                            sqlInsertUpdateD.SetParameter("MaximumQuantity", drTable.Item("MaximumQuantity").ToString)
                            sqlInsertUpdateD.SetParameter("IsEnableChangeQuantity", drTable.Item("IsEnableChangeQuantity").ToString)
                            sqlInsertUpdateD.SetParameter("CreateBy", drTable.Item("CreateBy").ToString)
                            sqlInsertUpdateD.SetParameter("CreateDate", CDate(drTable.Item("CreateDate")))
                            sqlInsertUpdateD.SetParameter("EditBy", drTable.Item("EditBy").ToString)
                            sqlInsertUpdateD.SetParameter("EditDate", CDate(drTable.Item("EditDate")))
                            sqlInsertUpdateD.SetParameter("Stamp", drTable.Item("Stamp").ToString)
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlInsertUpdateD.GenerateScript(sqlInsertUpdateD.SQL)).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Next
                        ' Templates use the same truncate-or-prune step. Here it is keyed on the
                        ' template id and checked against only the templates assigned to this
                        ' location.
                        If IsFreshDownloadAll = True Then
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateM").Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Else
                            Dim sqlSelectWithoutCompany As New SmartSQLClientCommand("Select AcPOSAddOnMenuTemplateMID From AcPOSAddOnMenuTemplateM")
                            Dim dtPOSAddOnMenuTemplateMLocalData As DataTable = sqlSelectWithoutCompany.ExecuteDataTable
                            For Each drTable As DataRow In dtPOSAddOnMenuTemplateMLocalData.Rows
                                If dtPOSAddOnMenuTemplateM.Select("AcPOSAddOnMenuTemplateMID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Length = 0 Then
                                    msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuTemplateM Where AcPOSAddOnMenuTemplateMID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Result
                                    If msgError.Count > 0 Then
                                        eRscMaster.Add(msgError.Text)
                                    End If
                                End If
                            Next
                        End If
                        ' Upserts each assigned template, keyed on its template id.
                        Dim sqlInsertUpdateTemplateM As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuTemplateM Where AcPOSAddOnMenuTemplateMID = @AcPOSAddOnMenuTemplateMID#s) Begin Insert Into AcPOSAddOnMenuTemplateM(AcPOSAddOnMenuTemplateMID,AcPOSAddOnMenuTemplateMDesc,AcCompanyID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcPOSAddOnMenuTemplateMID#s,@AcPOSAddOnMenuTemplateMDesc#s,@AcCompanyID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s) End Else Begin Update AcPOSAddOnMenuTemplateM Set AcPOSAddOnMenuTemplateMDesc=@AcPOSAddOnMenuTemplateMDesc#s,AcCompanyID=@AcCompanyID#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuTemplateMID=@AcPOSAddOnMenuTemplateMID#s End")
                        For Each drTable As DataRow In dtPOSAddOnMenuTemplateM.Rows
                            sqlInsertUpdateTemplateM.SetParameter("AcPOSAddOnMenuTemplateMID", drTable.Item("AcPOSAddOnMenuTemplateMID").ToString)
                            sqlInsertUpdateTemplateM.SetParameter("AcPOSAddOnMenuTemplateMDesc", drTable.Item("AcPOSAddOnMenuTemplateMDesc").ToString)
                            sqlInsertUpdateTemplateM.SetParameter("AcCompanyID", drTable.Item("AcCompanyID").ToString)
                            sqlInsertUpdateTemplateM.SetParameter("CreateBy", drTable.Item("CreateBy").ToString)
                            sqlInsertUpdateTemplateM.SetParameter("CreateDate", CDate(drTable.Item("CreateDate")))
                            sqlInsertUpdateTemplateM.SetParameter("EditBy", drTable.Item("EditBy").ToString)
                            sqlInsertUpdateTemplateM.SetParameter("EditDate", CDate(drTable.Item("EditDate")))
                            sqlInsertUpdateTemplateM.SetParameter("Stamp", drTable.Item("Stamp").ToString)
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlInsertUpdateTemplateM.GenerateScript(sqlInsertUpdateTemplateM.SQL)).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Next
                        ' Template lines use the same truncate-or-prune step, checked against the
                        ' lines of the assigned templates.
                        If IsFreshDownloadAll = True Then
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateD").Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Else
                            Dim sqlSelectWithoutCompany As New SmartSQLClientCommand("Select AcPOSAddOnMenuTemplateDID From AcPOSAddOnMenuTemplateD")
                            Dim dtPOSAddOnMenuTemplateDLocalData As DataTable = sqlSelectWithoutCompany.ExecuteDataTable
                            For Each drTable As DataRow In dtPOSAddOnMenuTemplateDLocalData.Rows
                                If dtPOSAddOnMenuTemplateD.Select("AcPOSAddOnMenuTemplateDID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Length = 0 Then
                                    msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuTemplateD Where AcPOSAddOnMenuTemplateDID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Result
                                    If msgError.Count > 0 Then
                                        eRscMaster.Add(msgError.Text)
                                    End If
                                End If
                            Next
                        End If
                        ' Each template line also carries a copy of the menu description and
                        ' effective dates, which are refreshed on every run.
                        Dim sqlInsertUpdateTemplateD As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuTemplateD Where AcPOSAddOnMenuTemplateDID = @AcPOSAddOnMenuTemplateDID#s) Begin Insert Into AcPOSAddOnMenuTemplateD(AcPOSAddOnMenuTemplateDID,AcPOSAddOnMenuTemplateMID,ItemNo,ItemDisplaySeq,AcPOSAddOnMenuMID,AcPOSAddOnMenuMDesc,EffectiveFrom,EffectiveTo,IsActive,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcPOSAddOnMenuTemplateDID#s,@AcPOSAddOnMenuTemplateMID#s,@ItemNo#s,@ItemDisplaySeq#s,@AcPOSAddOnMenuMID#s,@AcPOSAddOnMenuMDesc#s,@EffectiveFrom#d,@EffectiveTo#d,@IsActive#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s) End Else Begin Update AcPOSAddOnMenuTemplateD Set AcPOSAddOnMenuTemplateMID=@AcPOSAddOnMenuTemplateMID#s,ItemNo=@ItemNo#s,ItemDisplaySeq=@ItemDisplaySeq#s,AcPOSAddOnMenuMID=@AcPOSAddOnMenuMID#s,AcPOSAddOnMenuMDesc=@AcPOSAddOnMenuMDesc#s,EffectiveFrom=@EffectiveFrom#d,EffectiveTo=@EffectiveTo#d,IsActive=@IsActive#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuTemplateDID=@AcPOSAddOnMenuTemplateDID#s End")
                        For Each drTable As DataRow In dtPOSAddOnMenuTemplateD.Rows
                            sqlInsertUpdateTemplateD.SetParameter("AcPOSAddOnMenuTemplateDID", drTable.Item("AcPOSAddOnMenuTemplateDID").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("AcPOSAddOnMenuTemplateMID", drTable.Item("AcPOSAddOnMenuTemplateMID").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("ItemNo", drTable.Item("ItemNo").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("ItemDisplaySeq", drTable.Item("ItemDisplaySeq").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("AcPOSAddOnMenuMID", drTable.Item("AcPOSAddOnMenuMID").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("AcPOSAddOnMenuMDesc", drTable.Item("AcPOSAddOnMenuMDesc").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("EffectiveFrom", CDate(drTable.Item("EffectiveFrom")))
                            sqlInsertUpdateTemplateD.SetParameter("EffectiveTo", CDate(drTable.Item("EffectiveTo")))
                            sqlInsertUpdateTemplateD.SetParameter("IsActive", drTable.Item("IsActive").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("CreateBy", drTable.Item("CreateBy").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("CreateDate", CDate(drTable.Item("CreateDate")))
                            sqlInsertUpdateTemplateD.SetParameter("EditBy", drTable.Item("EditBy").ToString)
                            sqlInsertUpdateTemplateD.SetParameter("EditDate", CDate(drTable.Item("EditDate")))
                            sqlInsertUpdateTemplateD.SetParameter("Stamp", drTable.Item("Stamp").ToString)
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlInsertUpdateTemplateD.GenerateScript(sqlInsertUpdateTemplateD.SQL)).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Next
                        ' Assignments come last, checked against the rows read at the start of the
                        ' block. These are filtered by this location, so local assignment rows for
                        ' any other location are deleted in incremental mode.
                        If IsFreshDownloadAll = True Then
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSAddOnMenuTemplateAs").Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Else
                            Dim sqlSelectWithoutCompany As New SmartSQLClientCommand("Select AcPOSAddOnMenuTemplateAsID From AcPOSAddOnMenuTemplateAs")
                            Dim dtPOSAddOnMenuTemplateAsLocalData As DataTable = sqlSelectWithoutCompany.ExecuteDataTable
                            For Each drTable As DataRow In dtPOSAddOnMenuTemplateAsLocalData.Rows
                                If dtPOSAddOnMenuTemplateAs.Select("AcPOSAddOnMenuTemplateAsID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Length = 0 Then
                                    msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync("Delete AcPOSAddOnMenuTemplateAs Where AcPOSAddOnMenuTemplateAsID='" & drTable.Item(0).ToString.Replace("'", "''") & "'").Result
                                    If msgError.Count > 0 Then
                                        eRscMaster.Add(msgError.Text)
                                    End If
                                End If
                            Next
                        End If
                        ' Writes back exactly the location's assignment rows fetched at the start,
                        ' keyed on the assignment id.
                        Dim sqlInsertUpdateTemplateAs As New SmartSQLClientCommand("If Not Exists(Select 1 From AcPOSAddOnMenuTemplateAs Where AcPOSAddOnMenuTemplateAsID = @AcPOSAddOnMenuTemplateAsID#s) Begin Insert Into AcPOSAddOnMenuTemplateAs(AcPOSAddOnMenuTemplateAsID,AcLocationID,AcTerminalID,AcPOSAddOnMenuTemplateMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcPOSAddOnMenuTemplateAsID#s,@AcLocationID#s,@AcTerminalID#s,@AcPOSAddOnMenuTemplateMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s) End Else Begin Update AcPOSAddOnMenuTemplateAs Set AcLocationID=@AcLocationID#s,AcTerminalID=@AcTerminalID#s,AcPOSAddOnMenuTemplateMID=@AcPOSAddOnMenuTemplateMID#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPOSAddOnMenuTemplateAsID=@AcPOSAddOnMenuTemplateAsID#s End")
                        For Each drTable As DataRow In dtPOSAddOnMenuTemplateAs.Rows
                            sqlInsertUpdateTemplateAs.SetParameter("AcPOSAddOnMenuTemplateAsID", drTable.Item("AcPOSAddOnMenuTemplateAsID").ToString)
                            sqlInsertUpdateTemplateAs.SetParameter("AcLocationID", drTable.Item("AcLocationID").ToString)
                            sqlInsertUpdateTemplateAs.SetParameter("AcTerminalID", drTable.Item("AcTerminalID").ToString)
                            sqlInsertUpdateTemplateAs.SetParameter("AcPOSAddOnMenuTemplateMID", drTable.Item("AcPOSAddOnMenuTemplateMID").ToString)
                            sqlInsertUpdateTemplateAs.SetParameter("CreateBy", drTable.Item("CreateBy").ToString)
                            sqlInsertUpdateTemplateAs.SetParameter("CreateDate", CDate(drTable.Item("CreateDate")))
                            sqlInsertUpdateTemplateAs.SetParameter("EditBy", drTable.Item("EditBy").ToString)
                            sqlInsertUpdateTemplateAs.SetParameter("EditDate", CDate(drTable.Item("EditDate")))
                            sqlInsertUpdateTemplateAs.SetParameter("Stamp", drTable.Item("Stamp").ToString)
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlInsertUpdateTemplateAs.GenerateScript(sqlInsertUpdateTemplateAs.SQL)).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        Next
                    End If
                End If
            End If
        End If

        'Begin: New Sync Flow
        Dim POSItemMenuDisplaySimpleAttributeLookupAvailable As Boolean = False
        ' Uses the same version threshold as the system-setting stage below. When it holds, edits
        ' to the per-company menu settings also count as changes in the check that follows.
        If SmartUpdaterInfo.Instance().POSVersion >= "2022.3 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0005" Then
            POSItemMenuDisplaySimpleAttributeLookupAvailable = True
        End If

        'check need to sync?
        If IsFreshDownloadAll = False Then
            ' The change check runs only in incremental mode. A full download always proceeds to
            ' the reload stages.
            Dim sbSQL As New StringBuilder

            ' Distinct 1 returns at most one row. Any row means at least one menu, category
            ' placement, item placement, company link or setting was edited after the last POSMenu
            ' sync of this socket.
            sbSQL.AppendLine("Select Distinct 1 As rCount")
            sbSQL.AppendLine("From AcPOSMenu pm Join AcPOSMenuCategoryAs cat On pm.AcPOSMenuID=cat.AcPOSMenuID And pm.AcCompanyID=cat.AcCompanyID")
            sbSQL.AppendLine("Join AcPOSMenuCategoryItemAs item On cat.AcPOSMenuCategoryAsID=item.AcPOSMenuCategoryAsID")
            sbSQL.AppendLine("Join AcPOSMenuCompany com On com.AcPOSMenuID=pm.AcPOSMenuID")
            If POSItemMenuDisplaySimpleAttributeLookupAvailable = True Then
                ' The left join keeps menus whose company has no settings row. For those menus
                ' coms.EditDate is null, and their comparison never counts as a change.
                sbSQL.AppendLine("Left Join (select a.*, b.AcLocationID  from AcPOSMenuCompanySystemSetting a left join  AcLocation b on a.AcCompanyID= b.AcCompanyID) coms on coms.AcCompanyID = com.AcCompanyID and coms.AcLocationID = com.AcLocationID")
            End If
            sbSQL.AppendLine("Where com.AcLocationID=@AcLocationID#s")
            ' If this socket has no POSMenu row in the sync table, the subquery yields NULL. Every
            ' comparison is then unknown, no row returns and the download is skipped as unchanged.
            sbSQL.AppendLine("And (pm.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            sbSQL.AppendLine("Or cat.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            sbSQL.AppendLine("Or item.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            sbSQL.AppendLine("Or com.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            ' When the flag is off, IIf adds an empty line, and the Or list closes without the
            ' settings condition.
            sbSQL.AppendLine(IIf(POSItemMenuDisplaySimpleAttributeLookupAvailable = True, "Or coms.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')", ""))
            sbSQL.AppendLine(")")

            Dim SpUsp As New SmartCommand(sbSQL.ToString)
            SpUsp.SetParameter("AcLocationID", AcLocationID)
            SpUsp.SetParameter("AcClientSocketID", AcClientSocketID)
            Dim dt As DataTable = SpUsp.ExecuteDataTable(eRscMaster)
            ' An empty result means nothing changed. The bar is filled and the method returns. A
            ' failed check returns the same way, with the error left in eRscMaster for the caller.
            If eRscMaster.Count = 0 Then
                If dt.Rows.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                    Exit Sub
                End If
            Else
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                Exit Sub
            End If
        End If

        ' The company menu settings stage uses the same version threshold as the flag above. It
        ' runs in both download modes.
        If SmartUpdaterInfo.Instance().POSVersion >= "2022.3 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0005" Then
            ' The Where clause on b drops rows without a matching location. So despite the left
            ' join, only settings of companies that own this location are returned.
            Dim sqlSelectServerData As New SmartCommand("select a.* from AcPOSMenuCompanySystemSetting a left join  AcLocation b on a.AcCompanyID= b.AcCompanyID where b.AcLocationID= @AcLocationID#s")
            sqlSelectServerData.SetParameter("AcLocationID", AcLocationID)
            Dim dtSystemSetting As DataTable = sqlSelectServerData.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                'Insert or Update Ac
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSystemSetting.Rows.Count)

                ' The local settings table is emptied before reload, so each company row below is
                ' written fresh by the stored procedure.
                SmartSQLClient.Instance().ExecuteNonQuery("Truncate Table AcPOSMenuCompanySystemSetting")
                For Each dr As DataRow In dtSystemSetting.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' DoEvents lets the window handle pending messages between rows, because each
                    ' row's .Result call blocks this thread.
                    Application.DoEvents()

                    ' The command is built without a connection and handed to
                    ' ExecuteNonQueryAsync. The Using block disposes it after each row.
                    Dim sqlcmd As New SqlClient.SqlCommand
                    sqlcmd.CommandType = CommandType.StoredProcedure
                    sqlcmd.CommandText = "pfSyncAcPOSMenuCompanySystemSettingAddNewUpdateExists"
                    Using sqlcmd
                        With sqlcmd
                            ' Values are taken straight from the DataRow. A DBNull in the source
                            ' reaches the procedure as SQL NULL.
                            .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr.Item("AcCompanyID")
                            .Parameters.Add("@POSMenuRowPerPage", SqlDbType.Int).Value = dr.Item("POSMenuRowPerPage")
                            .Parameters.Add("@POSMenuColumnPerPage", SqlDbType.Int).Value = dr.Item("POSMenuColumnPerPage")
                            .Parameters.Add("@POSMenuItemFontSize", SqlDbType.Decimal).Value = dr.Item("POSMenuItemFontSize")
                            .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                            .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                            .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                            .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")

                            ' The font type parameter is sent only for version pairs at or above
                            ' this threshold. Older pairs call the procedure without it.
                            If SmartUpdaterInfo.Instance().POSVersion >= "2023.2 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2023.2 Build 0000 Hotfix 0003" Then
                                .Parameters.Add("@POSMenuItemFontType", SqlDbType.NVarChar).Value = dr.Item("POSMenuItemFontType")
                            End If
                        End With
                        Dim msgError As New SmartAccErrMsgList
                        msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                        If msgError.Count > 0 Then
                            eRscMaster.Add(msgError.Text)
                        End If
                    End Using
                Next
            End If

            ' After the reload, the local settings are read back and any company not in the source
            ' set is deleted. An error from the upsert loop or from this read skips that pass.
            Dim sqlSelectCheck As New SmartSQLClientCommand("select * from AcPOSMenuCompanySystemSetting")
            Dim dt As DataTable = sqlSelectCheck.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                'Delete
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

                For Each dr As DataRow In dt.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' This SmartCommand is never run against a database. It only renders a filter
                    ' expression with the quoted company id for DataTable.Select.
                    Dim spFindRows As New SmartCommand("AcCompanyID=@AcCompanyID#s")
                    spFindRows.SetParameter("AcCompanyID", dr.Item("AcCompanyID").ToString)
                    ' No matching source row means the company no longer has settings for this
                    ' location, so its local row is removed.
                    If dtSystemSetting.Select(spFindRows.GenerateScript(spFindRows.SQL, False)).Length = 0 Then
                        Dim sqlDelete As New SmartSQLClientCommand("Delete From AcPOSMenuCompanySystemSetting Where AcCompanyID=@AcCompanyID#s")
                        sqlDelete.SetParameter("AcCompanyID", dr.Item("AcCompanyID").ToString)
                        Dim msgError As New SmartAccErrMsgList
                        msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlDelete.GenerateScript(sqlDelete.SQL)).Result
                        If msgError.Count > 0 Then
                            eRscMaster.Add(msgError.Text)
                        End If
                    End If
                Next
            End If
        End If

        ' The menu header stage runs in both modes. The stored procedure returns the menus linked
        ' to this location's company.
        Dim SpUsp1 As New SmartCommand("Exec pfSyncAcPosMenuCompanySelect @AcLocationID#s")
        SpUsp1.SetParameter("AcLocationID", AcLocationID)
        Dim dtServerData As DataTable = SpUsp1.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            ' With no menus for the location, the Else branch at the end clears the local menu
            ' tables instead.
            If dtServerData.Rows.Count > 0 Then
                'Insert or Update AcPOSMenu
                eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenu").Result
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

                For Each dr As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' One stored procedure call per menu header. Each is awaited before the next
                    ' row starts.
                    Dim sqlcmd As New SqlClient.SqlCommand
                    sqlcmd.CommandType = CommandType.StoredProcedure
                    sqlcmd.CommandText = "pfSyncAcPOSMenuInsert"
                    Using sqlcmd
                        With sqlcmd
                            .Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuID")
                            .Parameters.Add("@Description", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuDesc")

                            ' Menu type and category grid size are sent only for the 2025.4
                            ' version pair.
                            If SmartUpdaterInfo.Instance().POSVersion >= "2025.4 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
                                .Parameters.Add("@MenuType", SqlDbType.NVarChar).Value = dr.Item("POSMenuType")
                                .Parameters.Add("@RowPerPage", SqlDbType.Int).Value = dr.Item("POSMenuCategoryRowPerPage")
                                .Parameters.Add("@ColumnPerPage", SqlDbType.Int).Value = dr.Item("POSMenuCategoryColumnPerPage")
                            End If

                        End With
                        Dim msgError As New SmartAccErrMsgList
                        msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                        If msgError.Count > 0 Then
                            eRscMaster.Add(msgError.Text)
                        End If
                    End Using
                Next

                'Insert or Update AcPOSMenuCategory
                SpUsp1.SQL = "Exec pfSyncAcPosMenuCategorySelect @AcLocationID#s"
                SpUsp1.SetParameter("AcLocationID", AcLocationID)
                Dim dtSubData As DataTable = SpUsp1.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSubData.Rows.Count)
                    ' Categories are truncated only after their source read succeeds, so a failed
                    ' read leaves the previous local categories in place.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenuCategory").Result
                    For Each dr As DataRow In dtSubData.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim sqlcmd As New SqlClient.SqlCommand
                        sqlcmd.CommandType = CommandType.StoredProcedure
                        sqlcmd.CommandText = "pfSyncAcPOSMenuCategoryInsert"
                        Using sqlcmd
                            With sqlcmd
                                .Parameters.Add("@AcPOSMenuCategoryID", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuCategoryID")
                                .Parameters.Add("@AcPOSMenuCategoryDesc", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuCategoryDesc")
                                .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                                .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                                .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                                .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                                .Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")

                                ' Category title, description and image are sent only for the
                                ' 2025.2 Build 0006 version pair.
                                If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0006" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0006" Then
                                    .Parameters.Add("@MenuCategoryTitle", SqlDbType.NVarChar).Value = dr.Item("MenuCategoryTitle")
                                    .Parameters.Add("@MenuCategoryDescription", SqlDbType.NVarChar).Value = dr.Item("MenuCategoryDescription")
                                    .Parameters.Add("@MenuCategoryImage", SqlDbType.VarBinary).Value = dr.Item("MenuCategoryImage")
                                End If

                            End With
                            Dim msgError As New SmartAccErrMsgList
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        End Using
                    Next
                End If

                'Insert or Update AcPosCatMenu
                SpUsp1.SQL = "Exec pfSyncAcPosMenuCategoryAsSelect @AcLocationID#s"
                SpUsp1.SetParameter("AcLocationID", AcLocationID)
                dtSubData = SpUsp1.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSubData.Rows.Count)
                    ' On this path a failed truncate replaces eRscMaster with its error list, but
                    ' the inserts below still run.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosCatMenu").Result
                    For Each dr As DataRow In dtSubData.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim sqlcmd As New SqlClient.SqlCommand
                        sqlcmd.CommandType = CommandType.StoredProcedure
                        sqlcmd.CommandText = "pfSyncAcPOSCatMenuInsert"
                        Using sqlcmd
                            With sqlcmd
                                .Parameters.Add("@Menu", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuID")
                                .Parameters.Add("@Page", SqlDbType.Int).Value = dr.Item("MenuPageNumber")
                                .Parameters.Add("@Position", SqlDbType.Int).Value = dr.Item("PositionInPage")
                                .Parameters.Add("@Category", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuCategoryID")

                                ' Grid coordinates, item grid size and button styling are sent
                                ' only for the 2025.4 version pair.
                                If SmartUpdaterInfo.Instance().POSVersion >= "2025.4 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
                                    .Parameters.Add("@PageNumber", SqlDbType.Int).Value = dr.Item("POSMenuCategoryPositionPageNumber")
                                    .Parameters.Add("@XFrom", SqlDbType.Int).Value = dr.Item("POSMenuCategoryPositionXFrom")
                                    .Parameters.Add("@XTo", SqlDbType.Int).Value = dr.Item("POSMenuCategoryPositionXTo")
                                    .Parameters.Add("@YFrom", SqlDbType.Int).Value = dr.Item("POSMenuCategoryPositionYFrom")
                                    .Parameters.Add("@YTo", SqlDbType.Int).Value = dr.Item("POSMenuCategoryPositionYTo")
                                    .Parameters.Add("@ItemRowPerPage", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemRowPerPage")
                                    .Parameters.Add("@ItemColumnPerPage", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemColumnPerPage")

                                    .Parameters.Add("@BtnImage", SqlDbType.VarBinary).Value = dr.Item("POSMenuCategoryBtnImage")
                                    .Parameters.Add("@BtnImageIsUseBgImage", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnImageIsUseBgImage")
                                    .Parameters.Add("@Text", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnText")
                                    .Parameters.Add("@TextHAlignment", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnTextHAlignment")
                                    .Parameters.Add("@TextVAlignment", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnTextVAlignment")
                                    .Parameters.Add("@TextOverlayBgColor", SqlDbType.Int).Value = dr.Item("POSMenuCategoryBtnTextOverlayBgColor")
                                    .Parameters.Add("@FontType", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnFontType")
                                    .Parameters.Add("@FontSize", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnFontSize")
                                    .Parameters.Add("@IsBold", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnFontStyleIsBold")
                                    .Parameters.Add("@IsItalic", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryBtnFontStyleIsItalic")
                                    .Parameters.Add("@ForeColor", SqlDbType.Int).Value = dr.Item("POSMenuCategoryBtnForeColor")
                                    .Parameters.Add("@BtnBgColor", SqlDbType.Int).Value = dr.Item("POSMenuCategoryBtnBgColor")
                                End If

                            End With
                            Dim msgError As New SmartAccErrMsgList
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        End Using
                    Next
                End If

                'Insert or Update AcPosItemMenu
                SpUsp1.SQL = "Exec pfSyncAcPosMenuCategoryItemAsSelect @AcLocationID#s"
                SpUsp1.SetParameter("AcLocationID", AcLocationID)
                dtSubData = SpUsp1.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSubData.Rows.Count)
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosItemMenu").Result
                    For Each dr As DataRow In dtSubData.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim sqlcmd As New SqlClient.SqlCommand
                        sqlcmd.CommandType = CommandType.StoredProcedure
                        sqlcmd.CommandText = "pfSyncAcPosItemMenuInsert"
                        Using sqlcmd
                            With sqlcmd
                                .Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = dr.Item("StockBarcode")
                                .Parameters.Add("@Menu", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuID")
                                .Parameters.Add("@Category", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuCategoryID")
                                .Parameters.Add("@Page", SqlDbType.Int).Value = dr.Item("ItemPageNumber")
                                .Parameters.Add("@Position", SqlDbType.Int).Value = dr.Item("ItemPositionInPage")

                                ' Section id, section description and display sequence are sent
                                ' only from the 2023.2 version pair on.
                                If SmartUpdaterInfo.Instance().POSVersion >= "2023.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2023.2 Build 0000 Hotfix 0000" Then
                                    .Parameters.Add("@AcPOSMenuSectionID", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuSectionID")
                                    .Parameters.Add("@AcPOSMenuSectionDesc", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuSectionDesc")
                                    .Parameters.Add("@DisplaySeq", SqlDbType.Int).Value = dr.Item("DisplaySeq")
                                End If

                                ' From 2025.4 each item also carries its own placement id and a
                                ' parent id, node order, node level and leaf flag. Together these
                                ' let items be arranged as a tree under their category.
                                If SmartUpdaterInfo.Instance().POSVersion >= "2025.4 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
                                    .Parameters.Add("@ItemAsID", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuCategoryItemAsID")
                                    .Parameters.Add("@PageNumber", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemPositionPageNumber")
                                    .Parameters.Add("@XFrom", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemPositionXFrom")
                                    .Parameters.Add("@XTo", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemPositionXTo")
                                    .Parameters.Add("@YFrom", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemPositionYFrom")
                                    .Parameters.Add("@YTo", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemPositionYTo")
                                    .Parameters.Add("@BtnImage", SqlDbType.VarBinary).Value = dr.Item("POSMenuCategoryItemBtnImage")
                                    .Parameters.Add("@BtnImageIsUseBgImage", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnImageIsUseBgImage")

                                    .Parameters.Add("@Text", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnText")
                                    .Parameters.Add("@TextHAlignment", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnTextHAlignment")
                                    .Parameters.Add("@TextVAlignment", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnTextVAlignment")
                                    .Parameters.Add("@TextOverlayBgColor", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemBtnTextOverlayBgColor")
                                    .Parameters.Add("@FontType", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnFontType")
                                    .Parameters.Add("@FontSize", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnFontSize")
                                    .Parameters.Add("@IsBold", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnFontStyleIsBold")
                                    .Parameters.Add("@IsItalic", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemBtnFontStyleIsItalic")
                                    .Parameters.Add("@ForeColor", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemBtnForeColor")
                                    .Parameters.Add("@BtnBgColor", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemBtnBgColor")

                                    .Parameters.Add("@ParentID", SqlDbType.NVarChar).Value = dr.Item("AcPOSMenuCategoryItemAsID_ParentID")
                                    .Parameters.Add("@NodeOrderNo", SqlDbType.Decimal).Value = dr.Item("POSMenuCategoryItemNodeOrderNo")
                                    .Parameters.Add("@NodeLevel", SqlDbType.Int).Value = dr.Item("POSMenuCategoryItemNodeLevel")
                                    .Parameters.Add("@IsLeafNode", SqlDbType.NVarChar).Value = dr.Item("POSMenuCategoryItemIsLeafNode")
                                End If

                            End With
                            Dim msgError As New SmartAccErrMsgList
                            msgError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                            If msgError.Count > 0 Then
                                eRscMaster.Add(msgError.Text)
                            End If
                        End Using
                    Next
                End If
            Else
                ' No menus for the location clears the menu, category placement and item placement
                ' tables. AcPOSMenuCategory is not in this list and keeps its rows.
                eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenu;Truncate Table AcPosCatMenu;Truncate Table AcPosItemMenu").Result
            End If
        End If
        ' The End entry carries the collected error text when any stage recorded a failure. This
        ' is the only place the run's errors reach the log.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Menu Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Menu Download", SyncProcessBatchID), "", "")
        End If
    End Sub
End Class
