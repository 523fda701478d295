Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Text

''' <summary>
''' Pulls card settings, prepaid and activation stock, active cards and the block list into the
''' local database one table at a time. Each table is upserted row by row, then local rows missing
''' from the fetched set are deleted.
''' </summary>
Public Class SyncMIFARESetting
    Inherits SmartSync
    ''' <summary>
    ''' Stores the caller's flag in IsFreshDownloadAll, a property inherited from SmartSync, when
    ''' the sync object is created and before SynchronizeData is called.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean) 'Sub New is used to set value of properties from outside
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the five table syncs in this fixed order on one progress bar. SQL errors are collected
    ''' in eRscMaster rather than thrown, so the caller checks its Count afterwards.
    ''' </summary>
    Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The location ID limits settings and stock items to companies of this counter's location.
        ' Cards and the block list do not use it.
        Dim strAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' The steps have different version gates. Settings need both version readings at 2022.3,
        ' and activation stock and cards need 2022.2. Prepaid stock always fetches and only
        ' narrows its upsert below 2022.2, and the block list has no version check at all. A step
        ' whose gate fails returns without fetching, so its local table stays exactly as it was.
        DoSyncMIFARESetting(pbarMaster, eRscMaster, strAcLocationID)
        ' Prepaid stock and activation stock both put the location ID into the same Exists filter,
        ' so the two stock tables cover the same set of companies.
        DoSyncMIFAREPrepaidStock(pbarMaster, eRscMaster, strAcLocationID)
        DoSyncMIFAREActivationStock(pbarMaster, eRscMaster, strAcLocationID)
        ' No step reads a local table that another step writes. The order therefore matters only
        ' for which later steps are held back by an error that an earlier step recorded.
        DoSyncMIFARECard(pbarMaster, eRscMaster, strAcLocationID)
        ' All five steps share eRscMaster. Once any step records an error, each later step still
        ' runs its fetch but skips every local insert, update and delete, because each writes only
        ' while the list is empty.
        DoSyncMIFAREBlockCardList(pbarMaster, eRscMaster, strAcLocationID)
    End Sub

    ''' <summary>
    ''' Mirrors AcMIFAREStockAs for the companies of the counter's location. It fetches the central
    ''' rows, upserts each by AcMIFAREStockAsID, then deletes local rows whose ID is absent from the
    ''' fetch. Unlike the activation stock, card and settings steps, it has no outer version check,
    ''' so this fetch runs on every call.
    ''' </summary>
    Private Sub DoSyncMIFAREPrepaidStock(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal paramAcLocationID As String)
        Dim strAcLocationID As String = paramAcLocationID

        'sync from SQL Remote to Server
        Dim sqlComm As New SmartCommand("Select a.* From AcMIFAREStockAs a Where Exists (Select 1 From AcLocation b Where a.AcCompanyID=b.AcCompanyID And b.AcLocationID=@AcLocationID#s)")
        ' Exists only tests for a matching AcLocation row, so a stock row is returned once even
        ' when several AcLocation rows share its company and location.
        sqlComm.SetParameter("AcLocationID", strAcLocationID)
        ' The Count check comes right after this call. A fetch that records an error therefore
        ' never reaches the branch that empties the local table; only a successful fetch with no
        ' rows does.
        Dim tbMaster As DataTable = sqlComm.ExecuteDataTable(eRscMaster)
        ' Each pass resets the bar to zero and sets its maximum to that pass's row count, so the
        ' bar restarts for every table and again for its delete pass.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster.Rows.Count)
        If eRscMaster.Count = 0 Then
            ' An empty fetch with no error takes the Else branch and deletes every row of the
            ' local table, so an empty central result always empties the local copy.
            If tbMaster.Rows.Count > 0 Then
                ' One upsert command is built and sent per fetched row; for example, 200 fetched
                ' stock rows mean 200 separate If Not Exists batches.
                For Each drMaster As DataRow In tbMaster.Rows
                    ' The next position is read back from the control, so the count relies on the
                    ' reset to 0 above. With 3 fetched rows the bar shows 1, 2 and 3 against a
                    ' maximum of 3.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' DoEvents pumps pending window messages so the bar repaints and the form
                    ' stays responsive between rows.
                    Application.DoEvents()

                    ' Versions compare as text, character by character. "2022.3 Build 0000" passes
                    ' a "2022.2 Build 0000" check because "3" sorts after "2" at the sixth
                    ' character. The counter version and the module version with hotfix must both
                    ' pass.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0000" Then
                        Dim sb As New StringBuilder
                        With sb
                            ' The batch is one If Not Exists ... Insert ... Else Update statement
                            ' keyed on AcMIFAREStockAsID. The same text serves a first run, which
                            ' inserts, and every later run, which updates.
                            .AppendLine("If Not Exists (Select 1 From AcMIFAREStockAs Where AcMIFAREStockAsID = @AcMIFAREStockAsID#s) Begin ")
                            .AppendLine("Insert Into AcMIFAREStockAs (AcMIFAREStockAsID,AcMIFAREStockAsDesc,Active,AcCompanyID,AcStockID,AcStockUOMID,POSDisplaySeq,CreateBy,CreateDate,EditBy,EditDate,Stamp,PrepaidValue) ")
                            .AppendLine("Select @AcMIFAREStockAsID#s,@AcMIFAREStockAsDesc#s,@Active#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@POSDisplaySeq#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s,@PrepaidValue#n ")
                            .AppendLine("End Else Begin ")

                            ' The update leaves AcCompanyID, AcStockID, AcStockUOMID, CreateBy and
                            ' CreateDate as they are locally. Only the insert writes them, so a
                            ' change to these columns in the source does not reach a row that
                            ' already exists.
                            .AppendLine("Update AcMIFAREStockAs Set AcMIFAREStockAsDesc=@AcMIFAREStockAsDesc#s,Active=@Active#s,POSDisplaySeq=@POSDisplaySeq#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s,PrepaidValue=@PrepaidValue#n ")
                            .AppendLine("Where AcMIFAREStockAsID=@AcMIFAREStockAsID#s End ")
                        End With
                        Dim sqlComm1 = New SmartSQLClientCommand(sb.ToString)
                        ' Every value except PrepaidValue goes in as the ToString of the row's
                        ' item, so a DBNull arrives as an empty string instead of throwing.
                        sqlComm1.SetParameter("AcMIFAREStockAsID", drMaster.Item("AcMIFAREStockAsID").ToString)
                        sqlComm1.SetParameter("AcMIFAREStockAsDesc", drMaster.Item("AcMIFAREStockAsDesc").ToString)
                        sqlComm1.SetParameter("Active", drMaster.Item("Active").ToString)
                        sqlComm1.SetParameter("AcCompanyID", drMaster.Item("AcCompanyID").ToString)
                        sqlComm1.SetParameter("AcStockID", drMaster.Item("AcStockID").ToString)
                        sqlComm1.SetParameter("AcStockUOMID", drMaster.Item("AcStockUOMID").ToString)
                        sqlComm1.SetParameter("POSDisplaySeq", drMaster.Item("POSDisplaySeq").ToString)
                        sqlComm1.SetParameter("CreateBy", drMaster.Item("CreateBy").ToString)
                        ' The dates in this step are passed as their ToString text, whose format
                        ' follows the current culture. The card and settings steps pass
                        ' Convert.ToDateTime results instead.
                        sqlComm1.SetParameter("CreateDate", drMaster.Item("CreateDate").ToString)
                        sqlComm1.SetParameter("EditBy", drMaster.Item("EditBy").ToString)
                        sqlComm1.SetParameter("EditDate", drMaster.Item("EditDate").ToString)
                        sqlComm1.SetParameter("Stamp", drMaster.Item("Stamp").ToString)
                        ' The value passes through Decimal before reaching the parameter as
                        ' Double. DBNull makes Convert.ToDecimal throw, which ends the whole sync
                        ' rather than adding to eRscMaster.
                        sqlComm1.SetParameter("PrepaidValue", Convert.ToDouble(Convert.ToDecimal(drMaster.Item("PrepaidValue"))))
                        ' The loop does not look at eRscMaster between rows, so every fetched row
                        ' is still sent after an earlier upsert has recorded an error.
                        sqlComm1.ExecuteNonQueryCommandAsync(eRscMaster)
                    Else
                        ' Below the version threshold, PrepaidValue is left out of both the insert
                        ' and the update. The fetch and delete pass run at any version.
                        Dim sb As New StringBuilder
                        With sb
                            ' Same key and shape as the versioned batch; only PrepaidValue is
                            ' dropped from the column lists.
                            .AppendLine("If Not Exists (Select 1 From AcMIFAREStockAs Where AcMIFAREStockAsID = @AcMIFAREStockAsID#s) Begin ")
                            .AppendLine("Insert Into AcMIFAREStockAs (AcMIFAREStockAsID,AcMIFAREStockAsDesc,Active,AcCompanyID,AcStockID,AcStockUOMID,POSDisplaySeq,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                            .AppendLine("Select @AcMIFAREStockAsID#s,@AcMIFAREStockAsDesc#s,@Active#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@POSDisplaySeq#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s ")
                            .AppendLine("End Else Begin ")

                            .AppendLine("Update AcMIFAREStockAs Set AcMIFAREStockAsDesc=@AcMIFAREStockAsDesc#s,Active=@Active#s,POSDisplaySeq=@POSDisplaySeq#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
                            .AppendLine("Where AcMIFAREStockAsID=@AcMIFAREStockAsID#s End")
                        End With
                        Dim sqlComm1 = New SmartSQLClientCommand(sb.ToString)
                        sqlComm1.SetParameter("AcMIFAREStockAsID", drMaster.Item("AcMIFAREStockAsID").ToString)
                        sqlComm1.SetParameter("AcMIFAREStockAsDesc", drMaster.Item("AcMIFAREStockAsDesc").ToString)
                        sqlComm1.SetParameter("Active", drMaster.Item("Active").ToString)
                        sqlComm1.SetParameter("AcCompanyID", drMaster.Item("AcCompanyID").ToString)
                        sqlComm1.SetParameter("AcStockID", drMaster.Item("AcStockID").ToString)
                        sqlComm1.SetParameter("AcStockUOMID", drMaster.Item("AcStockUOMID").ToString)
                        sqlComm1.SetParameter("POSDisplaySeq", drMaster.Item("POSDisplaySeq").ToString)
                        sqlComm1.SetParameter("CreateBy", drMaster.Item("CreateBy").ToString)
                        sqlComm1.SetParameter("CreateDate", drMaster.Item("CreateDate").ToString)
                        sqlComm1.SetParameter("EditBy", drMaster.Item("EditBy").ToString)
                        sqlComm1.SetParameter("EditDate", drMaster.Item("EditDate").ToString)
                        sqlComm1.SetParameter("Stamp", drMaster.Item("Stamp").ToString)
                        sqlComm1.ExecuteNonQueryCommandAsync(eRscMaster)
                    End If
                Next

                ' Keys are read after the upserts, so the delete pass sees the table with every
                ' fetched row already written.
                Dim sqlCommDel1 As New SmartSQLClientCommand("Select AcMIFAREStockAsID From AcMIFAREStockAs")
                Dim tbMaster1 = sqlCommDel1.ExecuteDataTable(eRscMaster)

                ' The delete pass runs only if the upserts and the key read-back left eRscMaster
                ' empty. After any recorded write or read error, no local row is removed in this
                ' step.
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster1.Rows.Count)
                    ' The local key list has no company filter, so a local row for a company
                    ' outside this location's scope never matches the fetched rows and is deleted
                    ' too.
                    For Each drMaster1 As DataRow In tbMaster1.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' The key is bound with SetParameter and then written into the filter text
                        ' by GenerateScript, the same route the delete statement takes below.
                        Dim sqlComm2 As New SmartCommand("AcMIFAREStockAsID=@AcMIFAREStockAsID#s ")
                        sqlComm2.SetParameter("AcMIFAREStockAsID", drMaster1.Item("AcMIFAREStockAsID").ToString)
                        ' The generated text is used as a DataTable.Select filter over the fetched
                        ' rows, so intCount is how many fetched rows carry this key. Zero means
                        ' the local row is no longer in the source and gets deleted.
                        Dim intCount As Integer = tbMaster.Select(sqlComm2.GenerateScript(sqlComm2.SQL, False)).Length
                        If intCount = 0 Then
                            ' Deletes by the same single key the upsert matched on, one statement
                            ' per missing key. For example, after the upsert, 5 local IDs of which
                            ' 3 were fetched give 2 deletes.
                            Dim sqlCommDel2 As New SmartSQLClientCommand("Delete From AcMIFAREStockAs Where AcMIFAREStockAsID = @AcMIFAREStockAsID#s")
                            sqlCommDel2.SetParameter("AcMIFAREStockAsID", drMaster1.Item("AcMIFAREStockAsID").ToString)
                            Dim eResult As New SmartAccErrMsgList
                            ' Result blocks until this delete completes. Its errors go to a
                            ' separate list and are appended as text, so a failed delete is
                            ' recorded and the loop goes on to the next key.
                            eResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommDel2.GenerateScript(sqlCommDel2.SQL)).Result
                            If eResult.Count > 0 Then
                                ' Only the Text of the delete's error list is added, so a failed
                                ' key makes a single Add call on eRscMaster however many messages
                                ' the delete produced.
                                eRscMaster.Add(eResult.Text)
                            End If
                        End If
                    Next
                End If
            Else
                ' One unfiltered delete clears the table. Since the maximum was set from an empty
                ' fetch, the bar stays at 0 of 0 for this step.
                Dim sqlComm3 = New SmartSQLClientCommand("DELETE FROM AcMIFAREStockAs")
                sqlComm3.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AcMIFAREActivationStockAs for the companies of the counter's location, but only when
    ''' both version readings reach 2022.2. Below that the method returns without fetching, leaving
    ''' the local table unchanged and the bar where the prepaid step left it. Its upsert, read-back
    ''' and delete pass all identify a row by stock, unit of measure and company.
    ''' </summary>
    Private Sub DoSyncMIFAREActivationStock(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal paramAcLocationID As String)
        Dim strAcLocationID As String = paramAcLocationID

        'sync from SQL Remote to Server
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0000" Then
            Dim sqlComm As New SmartCommand("Select a.* From AcMIFAREActivationStockAs a Where Exists (Select 1 From AcLocation b Where a.AcCompanyID=b.AcCompanyID And b.AcLocationID=@AcLocationID#s)")
            sqlComm.SetParameter("AcLocationID", strAcLocationID)
            Dim tbMaster As DataTable = sqlComm.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster.Rows.Count)
            If eRscMaster.Count = 0 Then
                If tbMaster.Rows.Count > 0 Then
                    For Each drMaster As DataRow In tbMaster.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        If SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0000" Then
                            Dim sb As New StringBuilder
                            With sb
                                ' Rows match on stock, unit of measure and company, not on ID, so
                                ' the update also overwrites AcMIFAREActivationStockAsID with the
                                ' fetched value.
                                .AppendLine("If Not Exists (Select 1 From AcMIFAREActivationStockAs Where AcStockID = @AcStockID#s AND AcStockUOMID = @AcStockUOMID#s AND AcCompanyID = @AcCompanyID#s) Begin ")
                                .AppendLine("Insert Into AcMIFAREActivationStockAs (AcMIFAREActivationStockAsID,AcMIFAREActivationStockAsDesc,Active,AcCompanyID,AcStockID,AcStockUOMID,POSDisplaySeq,CreateBy,CreateDate,EditBy,EditDate,Stamp,ActiveInDays) ")
                                .AppendLine("Select @AcMIFAREActivationStockAsID#s,@AcMIFAREActivationStockAsDesc#s,@Active#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@POSDisplaySeq#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s,@ActiveInDays#n ")
                                .AppendLine("End Else Begin ")

                                ' AcCompanyID, AcStockID and AcStockUOMID are not set because they
                                ' form the match key. CreateBy and CreateDate keep the values the
                                ' first insert wrote.
                                .AppendLine("Update AcMIFAREActivationStockAs Set AcMIFAREActivationStockAsID = @AcMIFAREActivationStockAsID#s , AcMIFAREActivationStockAsDesc=@AcMIFAREActivationStockAsDesc#s,Active=@Active#s,POSDisplaySeq=@POSDisplaySeq#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s,ActiveInDays=@ActiveInDays#n ")
                                .AppendLine("Where AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s AND AcCompanyID = @AcCompanyID#s End")
                            End With
                            Dim sqlComm1 = New SmartSQLClientCommand(sb.ToString)
                            ' As in the prepaid step, the ID, description and audit fields go in
                            ' as ToString text, so DBNull becomes an empty string; only
                            ' ActiveInDays is converted.
                            sqlComm1.SetParameter("AcMIFAREActivationStockAsID", drMaster.Item("AcMIFAREActivationStockAsID").ToString)
                            sqlComm1.SetParameter("AcMIFAREActivationStockAsDesc", drMaster.Item("AcMIFAREActivationStockAsDesc").ToString)
                            sqlComm1.SetParameter("Active", drMaster.Item("Active").ToString)
                            sqlComm1.SetParameter("AcCompanyID", drMaster.Item("AcCompanyID").ToString)
                            sqlComm1.SetParameter("AcStockID", drMaster.Item("AcStockID").ToString)
                            sqlComm1.SetParameter("AcStockUOMID", drMaster.Item("AcStockUOMID").ToString)
                            sqlComm1.SetParameter("POSDisplaySeq", drMaster.Item("POSDisplaySeq").ToString)
                            sqlComm1.SetParameter("CreateBy", drMaster.Item("CreateBy").ToString)
                            sqlComm1.SetParameter("CreateDate", drMaster.Item("CreateDate").ToString)
                            sqlComm1.SetParameter("EditBy", drMaster.Item("EditBy").ToString)
                            sqlComm1.SetParameter("EditDate", drMaster.Item("EditDate").ToString)
                            sqlComm1.SetParameter("Stamp", drMaster.Item("Stamp").ToString)
                            ' DBNull in ActiveInDays makes Convert.ToInt32 throw and ends the
                            ' sync.
                            sqlComm1.SetParameter("ActiveInDays", Convert.ToInt32(drMaster.Item("ActiveInDays")))
                            sqlComm1.ExecuteNonQueryCommandAsync(eRscMaster)
                        End If
                    Next

                    Dim sqlCommDel1 As New SmartSQLClientCommand("Select AcStockID, AcStockUOMID, AcCompanyID From AcMIFAREActivationStockAs")
                    Dim tbMaster1 = sqlCommDel1.ExecuteDataTable(eRscMaster)

                    If eRscMaster.Count = 0 Then
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster1.Rows.Count)
                        For Each drMaster1 As DataRow In tbMaster1.Rows
                            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                            Application.DoEvents()

                            ' The same three-column key as the upsert decides which local rows are
                            ' kept.
                            Dim sqlComm2 As New SmartCommand("AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s AND AcCompanyID = @AcCompanyID#s")
                            sqlComm2.SetParameter("AcStockID", drMaster1.Item("AcStockID").ToString)
                            sqlComm2.SetParameter("AcStockUOMID", drMaster1.Item("AcStockUOMID").ToString)
                            sqlComm2.SetParameter("AcCompanyID", drMaster1.Item("AcCompanyID").ToString)
                            ' A local row survives only if some fetched row agrees on all three
                            ' columns. For example, a row with the same stock and company but a
                            ' different unit of measure counts as missing and is deleted.
                            Dim intCount As Integer = tbMaster.Select(sqlComm2.GenerateScript(sqlComm2.SQL, False)).Length
                            If intCount = 0 Then
                                Dim sqlCommDel2 As New SmartSQLClientCommand("Delete From AcMIFAREActivationStockAs Where AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s AND AcCompanyID = @AcCompanyID#s")
                                sqlCommDel2.SetParameter("AcStockID", drMaster1.Item("AcStockID").ToString)
                                sqlCommDel2.SetParameter("AcStockUOMID", drMaster1.Item("AcStockUOMID").ToString)
                                sqlCommDel2.SetParameter("AcCompanyID", drMaster1.Item("AcCompanyID").ToString)
                                Dim eResult As New SmartAccErrMsgList
                                eResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommDel2.GenerateScript(sqlCommDel2.SQL)).Result
                                If eResult.Count > 0 Then
                                    eRscMaster.Add(eResult.Text)
                                End If
                            End If
                        Next
                    End If
                Else
                    ' Reached only when the version gate passed and the fetch returned no rows
                    ' without error; the whole local table is then cleared in one statement.
                    Dim sqlComm3 = New SmartSQLClientCommand("DELETE FROM AcMIFAREActivationStockAs")
                    sqlComm3.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the central card table when both version readings are at 2022.2 or above; below that
    ''' it returns without fetching and leaves the local card table as it is. Cards are identified
    ''' by AcMIFARECardID in the upsert, the read-back and the delete pass.
    ''' </summary>
    Private Sub DoSyncMIFARECard(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal paramAcLocationID As String)
        'sync from SQL Remote to Server
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0000" Then
            ' Only Active cards are fetched, with no location filter. A card whose status is no
            ' longer Active in the source is removed locally by the delete pass, not updated.
            Dim sqlComm As New SmartCommand("Select a.* From AcMIFARECard a WHERE CardStatus = 'Active' ")
            Dim tbMaster As DataTable = sqlComm.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster.Rows.Count)
            If eRscMaster.Count = 0 Then
                If tbMaster.Rows.Count > 0 Then
                    For Each drMaster As DataRow In tbMaster.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        If SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0000" Then
                            Dim sb As New StringBuilder
                            With sb
                                ' Keyed on AcMIFARECardID, so a card already present locally is
                                ' updated and a new one is inserted.
                                .AppendLine("If Not Exists (Select 1 From AcMIFARECard Where AcMIFARECardID = @AcMIFARECardID#s) Begin ")
                                .AppendLine("Insert Into AcMIFARECard (AcMIFARECardID,AcMIFARECardDesc,CardStatus,Remark,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                                .AppendLine("Select @AcMIFARECardID#s,@AcMIFARECardDesc#s,@CardStatus#s,@Remark#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n ")
                                .AppendLine("End Else Begin ")
                                ' Unlike the insert, the update leaves CreateBy and CreateDate
                                ' alone, so a local card keeps the creation values it was first
                                ' inserted with. CardStatus is rewritten with the fetched status,
                                ' which the fetch filter limits to Active.
                                .AppendLine("Update AcMIFARECard Set AcMIFARECardDesc=@AcMIFARECardDesc#s,CardStatus=@CardStatus#s,Remark=@Remark#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
                                .AppendLine("Where AcMIFARECardID=@AcMIFARECardID#s End")
                            End With
                            Dim sqlComm1 As New SmartSQLClientCommand(sb.ToString)
                            ' Card ID, description, status, remark and both user fields go in as
                            ' ToString text, so DBNull becomes an empty string. Only the two dates
                            ' and Stamp are converted to typed values below.
                            sqlComm1.SetParameter("AcMIFARECardID", drMaster.Item("AcMIFARECardID").ToString)
                            sqlComm1.SetParameter("AcMIFARECardDesc", drMaster.Item("AcMIFARECardDesc").ToString)
                            sqlComm1.SetParameter("CardStatus", drMaster.Item("CardStatus").ToString)
                            sqlComm1.SetParameter("Remark", drMaster.Item("Remark").ToString)
                            sqlComm1.SetParameter("CreateBy", drMaster.Item("CreateBy").ToString)
                            ' Convert.ToDateTime and Convert.ToInt32 throw on DBNull, so a card
                            ' row without CreateDate, EditDate or Stamp stops the sync.
                            sqlComm1.SetParameter("CreateDate", Convert.ToDateTime(drMaster.Item("CreateDate")))
                            sqlComm1.SetParameter("EditBy", drMaster.Item("EditBy").ToString)
                            sqlComm1.SetParameter("EditDate", Convert.ToDateTime(drMaster.Item("EditDate")))
                            sqlComm1.SetParameter("Stamp", Convert.ToInt32(drMaster.Item("Stamp")))
                            sqlComm1.ExecuteNonQueryCommandAsync(eRscMaster)
                        End If
                    Next

                    Dim sqlCommDel1 As New SmartSQLClientCommand("Select AcMIFARECardID From AcMIFARECard")
                    Dim tbMaster1 = sqlCommDel1.ExecuteDataTable(eRscMaster)

                    If eRscMaster.Count = 0 Then
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster1.Rows.Count)
                        For Each drMaster1 As DataRow In tbMaster1.Rows
                            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                            Application.DoEvents()

                            ' The filter uses the card ID alone, so a local card is kept only if
                            ' the Active-only fetch returned a row with that ID.
                            Dim sqlComm2 As New SmartCommand("AcMIFARECardID=@AcMIFARECardID#s")
                            sqlComm2.SetParameter("AcMIFARECardID", drMaster1.Item("AcMIFARECardID").ToString)
                            Dim intCount As Integer = tbMaster.Select(sqlComm2.GenerateScript(sqlComm2.SQL, False)).Length
                            If intCount = 0 Then
                                Dim sqlCommDel2 As New SmartSQLClientCommand("Delete From AcMIFARECard Where AcMIFARECardID=@AcMIFARECardID#s")
                                sqlCommDel2.SetParameter("AcMIFARECardID", drMaster1.Item("AcMIFARECardID").ToString)
                                Dim eResult As New SmartAccErrMsgList
                                eResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommDel2.GenerateScript(sqlCommDel2.SQL)).Result
                                If eResult.Count > 0 Then
                                    eRscMaster.Add(eResult.Text)
                                End If
                            End If
                        Next
                    End If
                Else
                    ' An empty successful fetch means no card in the source is Active, and the
                    ' whole local card table is then cleared.
                    Dim sqlComm3 = New SmartSQLClientCommand("DELETE FROM AcMIFARECard")
                    sqlComm3.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AcMIFARECompanySystemSetting, one row per company, for the counter's location. It
    ''' runs only when both version readings reach 2022.3, a higher bar than the stock and card
    ''' steps. Below it the method returns without fetching, so the local settings stay unchanged
    ''' and nothing is added to eRscMaster.
    ''' </summary>
    Private Sub DoSyncMIFARESetting(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal paramAcLocationID As String)
        Dim strAcLocationID As String = paramAcLocationID

        'sync from SQL Remote to Server
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0000" Then
            ' Only companies linked to this counter's location through AcLocation are fetched.
            ' AcCompanyID is the only key, both here and in the delete pass.
            Dim sqlComm As New SmartCommand("Select * From AcMIFARECompanySystemSetting inc Where Exists (Select 1 From AcLocation loc Where inc.AcCompanyID=loc.AcCompanyID And loc.AcLocationID=@AcLocationID#s) ")
            ' Binds the same location ID that the two stock steps use, so all three
            ' location-filtered tables cover the same companies.
            sqlComm.SetParameter("AcLocationID", strAcLocationID)
            Dim tbMaster As DataTable = sqlComm.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster.Rows.Count)
            If eRscMaster.Count = 0 Then
                If tbMaster.Rows.Count > 0 Then
                    For Each drMaster As DataRow In tbMaster.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim sb As New StringBuilder
                        With sb
                            .AppendLine("If Not Exists (Select 1 From AcMIFARECompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                            .AppendLine("Insert Into AcMIFARECompanySystemSetting (AcCompanyID,AcStockIDDeposit,AcStockUOMIDDeposit,AcStockIDRefund, AcStockUOMIDRefund,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                            .AppendLine("Select @AcCompanyID#s,@AcStockIDDeposit#s,@AcStockUOMIDDeposit#s,@AcStockIDRefund#s, @AcStockUOMIDRefund#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n ")
                            .AppendLine("End Else Begin ")
                            ' The update rewrites the deposit and refund stock and unit IDs and
                            ' the edit fields. AcCompanyID, CreateBy and CreateDate keep their
                            ' locally stored values.
                            .AppendLine("Update AcMIFARECompanySystemSetting Set AcStockIDDeposit=@AcStockIDDeposit#s,AcStockUOMIDDeposit=@AcStockUOMIDDeposit#s,AcStockIDRefund=@AcStockIDRefund#s, AcStockUOMIDRefund=@AcStockUOMIDRefund#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#n ")
                            .AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                        End With
                        Dim sqlComm1 = New SmartSQLClientCommand(sb.ToString)
                        sqlComm1.SetParameter("AcCompanyID", drMaster.Item("AcCompanyID").ToString)
                        sqlComm1.SetParameter("AcStockIDDeposit", drMaster.Item("AcStockIDDeposit").ToString)
                        sqlComm1.SetParameter("AcStockUOMIDDeposit", drMaster.Item("AcStockUOMIDDeposit").ToString)
                        sqlComm1.SetParameter("AcStockIDRefund", drMaster.Item("AcStockIDRefund").ToString)
                        sqlComm1.SetParameter("AcStockUOMIDRefund", drMaster.Item("AcStockUOMIDRefund").ToString)
                        sqlComm1.SetParameter("CreateBy", drMaster.Item("CreateBy").ToString)
                        ' DBNull in CreateDate, EditDate or Stamp makes the conversion throw and
                        ' ends the sync.
                        sqlComm1.SetParameter("CreateDate", Convert.ToDateTime(drMaster.Item("CreateDate")))
                        sqlComm1.SetParameter("EditBy", drMaster.Item("EditBy").ToString)
                        sqlComm1.SetParameter("EditDate", Convert.ToDateTime(drMaster.Item("EditDate")))
                        ' Stamp goes in as an Int32 here and in the card step, but as text in the
                        ' prepaid, activation and block list steps.
                        sqlComm1.SetParameter("Stamp", Convert.ToInt32(drMaster.Item("Stamp")))
                        sqlComm1.ExecuteNonQueryCommandAsync(eRscMaster)
                    Next

                    ' The local key list covers every company in the table. A settings row for a
                    ' company outside this location finds no match in the filtered fetch and is
                    ' removed.
                    Dim sqlCommDel1 As New SmartSQLClientCommand("Select AcCompanyID From AcMIFARECompanySystemSetting")
                    Dim tbMaster1 = sqlCommDel1.ExecuteDataTable(eRscMaster)

                    If eRscMaster.Count = 0 Then
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster1.Rows.Count)
                        For Each drMaster1 As DataRow In tbMaster1.Rows
                            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                            Application.DoEvents()

                            Dim sqlComm2 As New SmartCommand("AcCompanyID=@AcCompanyID#s")
                            sqlComm2.SetParameter("AcCompanyID", drMaster1.Item("AcCompanyID").ToString)
                            ' For example, local companies A, B and C checked against fetched A
                            ' and C give counts 1, 0 and 1, so only B is deleted.
                            Dim intCount As Integer = tbMaster.Select(sqlComm2.GenerateScript(sqlComm2.SQL, False)).Length
                            If intCount = 0 Then
                                Dim sqlCommDel2 As New SmartSQLClientCommand("Delete From AcMIFARECompanySystemSetting Where AcCompanyID=@AcCompanyID#s")
                                sqlCommDel2.SetParameter("AcCompanyID", drMaster1.Item("AcCompanyID").ToString)
                                Dim eResult As New SmartAccErrMsgList
                                eResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommDel2.GenerateScript(sqlCommDel2.SQL)).Result
                                If eResult.Count > 0 Then
                                    eRscMaster.Add(eResult.Text)
                                End If
                            End If
                        Next
                    End If
                Else
                    ' Reached when the location-filtered fetch succeeds with no rows. Every local
                    ' settings row is then removed, including those of companies at other
                    ' locations.
                    Dim sqlComm3 = New SmartSQLClientCommand("DELETE FROM AcMIFARECompanySystemSetting")
                    sqlComm3.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the whole central AcMIFARECardBlockAs table with no location filter and no version
    ''' check, so, like the prepaid stock fetch, it runs on every call. Entries are identified by
    ''' AcMIFARECardBlockAsID, not by CardNo, in the upsert, the read-back and the delete pass.
    ''' </summary>
    Private Sub DoSyncMIFAREBlockCardList(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal paramAcLocationID As String)
        'sync from SQL Remote to Server
        Dim sqlComm As New SmartCommand("Select a.* From AcMIFARECardBlockAs a ")
        Dim tbMaster As DataTable = sqlComm.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster.Rows.Count)
        If eRscMaster.Count = 0 Then
            If tbMaster.Rows.Count > 0 Then
                For Each drMaster As DataRow In tbMaster.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim sb As New StringBuilder
                    With sb
                        ' Keyed on the entry ID, so two entries with the same CardNo are kept as
                        ' separate rows.
                        .AppendLine("If Not Exists (Select 1 From AcMIFARECardBlockAs Where AcMIFARECardBlockAsID = @AcMIFARECardBlockAsID#s) Begin ")
                        .AppendLine("Insert Into AcMIFARECardBlockAs(AcMIFARECardBlockAsID,CardNo,IsBlock,BlockRemark,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                        .AppendLine("Select @AcMIFARECardBlockAsID#s,@CardNo#s,@IsBlock#s,@BlockRemark#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s ")
                        .AppendLine("End Else Begin ")
                        ' Unlike every other upsert in this class, the update also overwrites
                        ' CreateBy and CreateDate, so a block entry's local creation fields follow
                        ' the source on each run.
                        .AppendLine("Update AcMIFARECardBlockAs Set CardNo=@CardNo#s,IsBlock=@IsBlock#s,BlockRemark=@BlockRemark#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
                        .AppendLine("Where AcMIFARECardBlockAsID=@AcMIFARECardBlockAsID#s End")
                    End With
                    Dim sqlComm1 = New SmartSQLClientCommand(sb.ToString)
                    ' All nine values, dates and Stamp included, are passed as ToString text, so
                    ' this step has no conversion that throws on DBNull.
                    sqlComm1.SetParameter("AcMIFARECardBlockAsID", drMaster.Item("AcMIFARECardBlockAsID").ToString)
                    sqlComm1.SetParameter("CardNo", drMaster.Item("CardNo").ToString)
                    sqlComm1.SetParameter("IsBlock", drMaster.Item("IsBlock").ToString)
                    sqlComm1.SetParameter("BlockRemark", drMaster.Item("BlockRemark").ToString)
                    sqlComm1.SetParameter("CreateBy", drMaster.Item("CreateBy").ToString)
                    sqlComm1.SetParameter("CreateDate", drMaster.Item("CreateDate").ToString)
                    sqlComm1.SetParameter("EditBy", drMaster.Item("EditBy").ToString)
                    sqlComm1.SetParameter("EditDate", drMaster.Item("EditDate").ToString)
                    sqlComm1.SetParameter("Stamp", drMaster.Item("Stamp").ToString)
                    ' As in the other steps, an error from one row's write stays in eRscMaster
                    ' while the remaining rows are still sent.
                    sqlComm1.ExecuteNonQueryCommandAsync(eRscMaster)
                Next

                Dim sqlCommDel1 As New SmartSQLClientCommand("Select AcMIFARECardBlockAsID From AcMIFARECardBlockAs")
                Dim tbMaster1 = sqlCommDel1.ExecuteDataTable(eRscMaster)

                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbMaster1.Rows.Count)
                    For Each drMaster1 As DataRow In tbMaster1.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Dim sqlComm2 As New SmartCommand("AcMIFARECardBlockAsID=@AcMIFARECardBlockAsID#s ")
                        sqlComm2.SetParameter("AcMIFARECardBlockAsID", drMaster1.Item("AcMIFARECardBlockAsID").ToString)
                        ' For example, if the source replaces entry X for a card with entry Y, Y
                        ' is inserted above. X, now absent from the fetch, gives a count of 0 and
                        ' is deleted.
                        Dim intCount As Integer = tbMaster.Select(sqlComm2.GenerateScript(sqlComm2.SQL, False)).Length
                        If intCount = 0 Then
                            Dim sqlCommDel2 As New SmartSQLClientCommand("Delete From AcMIFARECardBlockAs Where AcMIFARECardBlockAsID = @AcMIFARECardBlockAsID#s")
                            sqlCommDel2.SetParameter("AcMIFARECardBlockAsID", drMaster1.Item("AcMIFARECardBlockAsID").ToString)
                            Dim eResult As New SmartAccErrMsgList
                            eResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommDel2.GenerateScript(sqlCommDel2.SQL)).Result
                            ' This is the last place a step can add to eRscMaster before
                            ' SynchronizeData returns, so the caller's list then holds every error
                            ' the five steps recorded.
                            If eResult.Count > 0 Then
                                eRscMaster.Add(eResult.Text)
                            End If
                        End If
                    Next
                End If
            Else
                ' An empty central block list clears every local entry, since neither the fetch
                ' nor this delete has a filter.
                Dim sqlComm3 = New SmartSQLClientCommand("DELETE FROM AcMIFARECardBlockAs")
                sqlComm3.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        End If
    End Sub

End Class
