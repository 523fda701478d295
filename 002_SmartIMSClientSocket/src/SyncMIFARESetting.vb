' Downloads MIFARE stock settings and card block records changed since the last MIFARE sync and
' inserts or updates them locally, one record at a time. The method runs two phases in a fixed
' order: stock settings first, then card blocks. Both phases read through SmartCommand and write
' each row through SmartSQLClientCommand. Errors from every read and write collect in the caller's
' eRscMaster list. The final log entry carries those errors when the list is not empty.
Imports SmartAccLibrary

Public Class SyncMIFARESetting : Inherits SmartSync

    ''' <summary>
    ''' Stores the caller's choice in the inherited IsFreshDownloadAll flag; nothing else is set up
    ''' here.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' eRscMaster is ByRef and shared across both phases, so an error from the first phase is still
    ''' in the list when the end-of-run log is written.
    ''' </summary>
    Public Overloads Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "MIFare Setting Download", SyncProcessBatchID))

        ' The location returned here limits the stock query to rows whose AcCompanyID matches that
        ' location's company.
        Dim strServerLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' The filter is inclusive (>=), so rows edited exactly at the stored SyncDate are sent
        ' again and simply re-updated. If no AcClientSocketSyncAs row matches, the subquery yields
        ' NULL, the comparison is never true, and no rows come back.
        Dim ocmd1 As New SmartCommand("Select a.* From AcMIFAREStockAs a " &
                                                         "Where a.EditDate >= (Select SyncDate From AcClientSocketSyncAs " &
        "Where AcClientSocketID=@AcClientSocketID#s And AcClientSocketSyncID=@AcClientSocketSyncID#s) " &
                                                           "And Exists (Select 1 From AcLocation b Where a.AcCompanyID=b.AcCompanyID And b.AcLocationID=@AcLocationID#s)")
        ocmd1.SetParameter("AcClientSocketID", AcClientSocketID)
        ' Both queries in this method use the same sync key, MIFARESetting, so they share one
        ' SyncDate cut-off.
        ocmd1.SetParameter("AcClientSocketSyncID", SmartSyncControl.AcClientSocketSyncIDEnum.MIFARESetting.ToString)
        ocmd1.SetParameter("AcLocationID", strServerLocationID)
        ' On a failed read the error is added to eRscMaster rather than stopping the method.
        Dim dtMIFAREStockAs As DataTable = ocmd1.ExecuteDataTable(eRscMaster)

        ' The bar is reset to 0 with a maximum equal to the row count. For example, with 40 rows
        ' it ends at 40/40 after the loop.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMIFAREStockAs.Rows.Count)

        For Each oRowMIFAREStockAs As DataRow In dtMIFAREStockAs.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the window handle pending messages, such as progress bar repaints, between
            ' rows.
            Application.DoEvents()

            ' The existence test keys on AcMIFAREStockAsID only. The Update branch changes
            ' description, Active, display sequence and the edit fields, but leaves AcCompanyID,
            ' AcStockID, AcStockUOMID, CreateBy and CreateDate as first inserted.
            Dim oCmd2 As New SmartSQLClientCommand("If Not Exists (Select 1 From AcMIFAREStockAs Where AcMIFAREStockAsID = @AcMIFAREStockAsID#s) " &
                                                    "Begin " &
                                                      "Insert Into AcMIFAREStockAs (AcMIFAREStockAsID,AcMIFAREStockAsDesc,Active,AcCompanyID,AcStockID,AcStockUOMID,POSDisplaySeq,CreateBy,CreateDate,EditBy,EditDate,Stamp) " &
                                                      "Select @AcMIFAREStockAsID#s,@AcMIFAREStockAsDesc#s,@Active#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@POSDisplaySeq#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s " &
                                                    "End " &
                                                    "Else " &
                                                    "Begin " &
                                                      "Update AcMIFAREStockAs Set AcMIFAREStockAsDesc=@AcMIFAREStockAsDesc#s,Active=@Active#s,POSDisplaySeq=@POSDisplaySeq#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcMIFAREStockAsID=@AcMIFAREStockAsID#s " &
                                                    "End")

            ' Every column is passed as text via ToString. Each SetParameter name matches a
            ' placeholder in the SQL with its # suffix removed.
            oCmd2.SetParameter("AcMIFAREStockAsID", oRowMIFAREStockAs("AcMIFAREStockAsID").ToString)
            oCmd2.SetParameter("AcMIFAREStockAsDesc", oRowMIFAREStockAs("AcMIFAREStockAsDesc").ToString)
            oCmd2.SetParameter("Active", oRowMIFAREStockAs("Active").ToString)
            oCmd2.SetParameter("AcCompanyID", oRowMIFAREStockAs("AcCompanyID").ToString)
            oCmd2.SetParameter("AcStockID", oRowMIFAREStockAs("AcStockID").ToString)
            oCmd2.SetParameter("AcStockUOMID", oRowMIFAREStockAs("AcStockUOMID").ToString)
            oCmd2.SetParameter("POSDisplaySeq", oRowMIFAREStockAs("POSDisplaySeq").ToString)
            oCmd2.SetParameter("CreateBy", oRowMIFAREStockAs("CreateBy").ToString)
            oCmd2.SetParameter("CreateDate", oRowMIFAREStockAs("CreateDate").ToString)
            oCmd2.SetParameter("EditBy", oRowMIFAREStockAs("EditBy").ToString)
            oCmd2.SetParameter("EditDate", oRowMIFAREStockAs("EditDate").ToString)
            oCmd2.SetParameter("Stamp", oRowMIFAREStockAs("Stamp").ToString)
            ' Any error from the write goes into eRscMaster, and the loop continues with the next
            ' row.
            oCmd2.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        ' Unlike the stock query, this one has no location or company filter, so every changed
        ' card block row is downloaded.
        Dim ocmd3 As New SmartCommand("Select * From AcMIFARECardBlockAs Where EditDate>=(Select SyncDate From AcClientSocketSyncAs " &
        "Where AcClientSocketID=@AcClientSocketID#s And AcClientSocketSyncID=@AcClientSocketSyncID#s)")
        ocmd3.SetParameter("AcClientSocketID", AcClientSocketID)
        ocmd3.SetParameter("AcClientSocketSyncID", SmartSyncControl.AcClientSocketSyncIDEnum.MIFARESetting.ToString)
        Dim dtMIFARECardBlockAs As DataTable = ocmd3.ExecuteDataTable(eRscMaster)

        ' The same progress bar is reused for this second phase and is reset to 0 with the card
        ' block row count as its new maximum.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMIFARECardBlockAs.Rows.Count)

        For Each dr3 As DataRow In dtMIFARECardBlockAs.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Existence is tested and the update matches rows by AcMIFARECardBlockAsID; the update
            ' also overwrites CardNo, CreateBy and CreateDate.
            Dim ocmd4 As New SmartSQLClientCommand("If Not Exists (Select 1 From AcMIFARECardBlockAs Where AcMIFARECardBlockAsID = @AcMIFARECardBlockAsID#s) " &
                                                    "Begin " &
                                                      "Insert Into AcMIFARECardBlockAs(AcMIFARECardBlockAsID,CardNo,IsBlock,BlockRemark,CreateBy,CreateDate,EditBy,EditDate,Stamp)" &
                                                      "Select @AcMIFARECardBlockAsID#s,@CardNo#s,@IsBlock#s,@BlockRemark#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s " &
                                                    "End " &
                                                    "Else " &
                                                    "Begin " &
                                                      "Update AcMIFARECardBlockAs Set CardNo=@CardNo#s,IsBlock=@IsBlock#s,BlockRemark=@BlockRemark#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcMIFARECardBlockAsID=@AcMIFARECardBlockAsID#s " &
                                                    "End")

            ocmd4.SetParameter("AcMIFARECardBlockAsID", dr3("AcMIFARECardBlockAsID").ToString)
            ocmd4.SetParameter("CardNo", dr3("CardNo").ToString)
            ocmd4.SetParameter("IsBlock", dr3("IsBlock").ToString)
            ocmd4.SetParameter("BlockRemark", dr3("BlockRemark").ToString)
            ocmd4.SetParameter("CreateBy", dr3("CreateBy").ToString)
            ocmd4.SetParameter("CreateDate", dr3("CreateDate").ToString)
            ocmd4.SetParameter("EditBy", dr3("EditBy").ToString)
            ocmd4.SetParameter("EditDate", dr3("EditDate").ToString)
            ocmd4.SetParameter("Stamp", dr3("Stamp").ToString)
            ocmd4.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        ' The end entry includes the accumulated error text from both phases when any error was
        ' recorded.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "MIFare Setting Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "MIFare Setting Download", SyncProcessBatchID))
        End If
    End Sub

End Class
