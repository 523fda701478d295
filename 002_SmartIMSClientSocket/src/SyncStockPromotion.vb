' Downloads promotion data from the server for the POS location and applies it to the local POS
' database. SynchronizeData first asks a check-point procedure whether the Promotion task is
' enabled. If it is, the setting, header, buy-item and get-item steps run in that order, all
' sharing one error list passed by reference, and each later step does nothing once that list
' holds an error. The setting step writes row by row through a stored procedure, while the other
' three bulk-copy their result sets into CAR-prefixed tables and append SQL to FSQLString.
' DoExecuteDatabase then runs that accumulated script as one batch, which forms a complete
' transaction only when the header, buy-item and get-item steps have all appended their parts.
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartDALClient
Imports SmartAccLibrary.SmartSQLClient
Imports System.Text
Imports Atp.FileSystem

''' <summary>
''' Promotion download task built on SmartSync, whose members AcClientSocketID,
''' AcClientSocketSyncID, SyncProcessBatchID, dtServerData, IsFreshDownloadAll and the
''' InvokeIfRequired helpers are used throughout.
''' </summary>
Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' The initializer runs once per instance, so each object gets its own value of the form
    ''' "Promotion-" followed by a new GUID.
    ''' </summary>
    Private FTargetDownloadFileID As String = "Promotion-" & Guid.NewGuid.ToString
    ''' <summary>
    ''' Sits under the executable's folder and ends with a backslash, so a file name can be appended
    ''' directly.
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"
    ''' <summary>
    ''' Collects the SQL script built by the header, buy-item and get-item steps. DoExecuteDatabase
    ''' runs it as a single batch.
    ''' </summary>
    Private FSQLString As New System.Text.StringBuilder

    Public Sub New(ByVal DownloadAll As Boolean)
        ' The constructor only records the caller's choice in the inherited IsFreshDownloadAll
        ' flag.
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point for one promotion download run. Every step adds its errors to eRscMaster, so the
    ''' caller sees the combined result, and the end log entry includes the error text whenever any
    ''' step failed.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")

        ' The POS counter's location ID scopes both the check-point query and the three CAR
        ' selects below.
        Dim strLocationID As String = SmartSQLClient.Instance().GetPOSCounterDownload

        ' Clearing the script first keeps a reused instance from re-running SQL left over from a
        ' previous run.
        FSQLString.Clear()

        Dim cmdCheckPoint As New SmartCommand("EXEC pfSyncAcClientSocketSyncCheckPointSelect @AcLocationID#s, @AcClientSocketID#s, @AcClientSocketSyncID#s, @CheckPointTaskID#s")
        With cmdCheckPoint
            .SetParameter("AcLocationID", strLocationID)
            .SetParameter("AcClientSocketID", AcClientSocketID)
            .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            .SetParameter("CheckPointTaskID", "Promotion")
        End With
        ' When the query records no error, at least one row is expected, because row 0 is read
        ' without a count check.
        Dim dtCheckPoint As DataTable = cmdCheckPoint.ExecuteDataTable(eRscMaster)
        Dim blnIsSyncEnabled As Boolean = False
        If eRscMaster.Count = 0 Then
            ' Only an exact "Y" enables the sync. Any other value, or a failed check-point query,
            ' leaves blnIsSyncEnabled False and skips all download work.
            blnIsSyncEnabled = dtCheckPoint.Rows(0)("IsSyncEnabled").ToString.Equals("Y")
        End If

        If blnIsSyncEnabled Then

            ' Order matters. The header step opens the transaction in FSQLString and the get-item
            ' step commits it, so the buy-item part must fall between them.
            DoPromotionSetting(pbarMaster, lblProgressStatus, eRscMaster)
            DoPromotionHeader(pbarMaster, lblProgressStatus, eRscMaster, strLocationID)
            DoPromotionBuyItems(pbarMaster, lblProgressStatus, eRscMaster, strLocationID)
            DoPromotionGetItems(pbarMaster, lblProgressStatus, eRscMaster, strLocationID)

            ' The script runs only if every step succeeded. A partial script could open a
            ' transaction without its COMMIT.
            If eRscMaster.Count = 0 Then
                DoExecuteDatabase(eRscMaster, lblProgressStatus)
            End If

        End If

        ' Resets the label to a bare "Status:" whether or not the sync ran. DoEvents lets the form
        ' repaint before logging.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", ControlChars.NewLine, eRscMaster.Text), String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
        End If

    End Sub

    ''' <summary>
    ''' Pulls promotion settings for this client socket and applies each row through an upsert
    ''' stored procedure. Unlike the other steps, it has no early exit on existing errors, though
    ''' SynchronizeData only calls it with an empty error list.
    ''' </summary>
    Public Sub DoPromotionSetting(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Getting promotion setting...", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting promotion setting...")

        Application.DoEvents()

        Dim cmdSelect As New SmartCommand("Exec pfSyncAcPromotionSettingSelect @AcClientSocketID#s, @IsUpdateOnly#s ")
        cmdSelect.SetParameter("AcClientSocketID", AcClientSocketID)
        ' IsUpdateOnly is always sent as "Y" from this method.
        cmdSelect.SetParameter("IsUpdateOnly", "Y")

        ' The result goes into the inherited dtServerData field rather than a local table.
        dtServerData = cmdSelect.ExecuteDataTable(eRscMaster)

        SmartFileLogger.Instance().WriteToLog("Applying promotion setting", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying promotion setting")
        Application.DoEvents()
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar's maximum equals the row count, so with 25 rows it advances from 0 to 25, one
        ' step per row.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each eRowMaster As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            Application.DoEvents()

            ' No connection is set on this command. It is handed to SmartSQLClient to execute, and
            ' the Using block disposes it after each row.
            Dim cmdUpdate As New System.Data.SqlClient.SqlCommand
            cmdUpdate.CommandType = System.Data.CommandType.StoredProcedure
            cmdUpdate.CommandText = "pfSyncAcPromotionSettingAddNewUpdateExists"

            Using cmdUpdate
                With cmdUpdate
                    .Parameters.Add("@AcPromotionSettingID", SqlDbType.NVarChar).Value = eRowMaster.Item("AcPromotionSettingID")
                    .Parameters.Add("@AcPromotionSettingDesc", SqlDbType.NVarChar).Value = eRowMaster.Item("AcPromotionSettingDesc")
                    .Parameters.Add("@Remark", SqlDbType.NVarChar).Value = eRowMaster.Item("Remark")
                    .Parameters.Add("@Active", SqlDbType.NVarChar).Value = eRowMaster.Item("Active")
                    ' DisplaySeq, the dates and Stamp are typed as Decimal, DateTime and Int, so
                    ' the source row values must convert to those types.
                    .Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = eRowMaster.Item("DisplaySeq")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = eRowMaster.Item("CreateDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = eRowMaster.Item("CreateBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = eRowMaster.Item("EditDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = eRowMaster.Item("EditBy")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = eRowMaster.Item("Stamp")

                    Dim eErrMsg As New SmartAccErrMsgList
                    ' Reading .Result blocks until the call finishes, so rows are applied strictly
                    ' one after another.
                    eErrMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    ' A failing row adds its text to eRscMaster but does not stop the loop, so the
                    ' remaining rows are still attempted.
                    If eErrMsg.Count > 0 Then
                        eRscMaster.Add(eErrMsg.Text)
                    End If

                End With
            End Using
        Next

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("Done promotion setting.{0}{1}", ControlChars.NewLine, eRscMaster.Text), String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("Done promotion setting.", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
        End If

    End Sub

    ''' <summary>
    ''' Downloads today's promotion headers for the location into the staging table
    ''' CARAcCARPromoHeader. It then appends the SQL that opens the transaction and replaces
    ''' AcCARPromoHeader from that staging table.
    ''' </summary>
    Public Sub DoPromotionHeader(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String)
        ' Skips the step entirely once an earlier step has recorded an error, leaving FSQLString
        ' without a header section.
        If eRscMaster.Count > 0 Then Exit Sub

        Dim cmdSelect As New SmartCommand("Exec pfSyncAcCARPromoHeaderSelect @AcLocationID#s, @POSDate#d")
        cmdSelect.SetParameter("AcLocationID", strLocationID)
        ' Today.Date uses the local machine's date at midnight, so the server returns promotions
        ' relevant to the POS's current day.
        cmdSelect.SetParameter("POSDate", Today.Date)

        SmartFileLogger.Instance().WriteToLog("Start (Download)", "Promotion Header", "", "")

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting promotion header...")

        Application.DoEvents()

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The four progress steps are: start, table recreation, bulk copy, and script preparation.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 4)

        Try
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            SmartSQLClient.Instance.DropAndCreateTableAcCARPromoHeader()

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim eDS As New DataSet("MyDataSet")

            ' The inner Try records a select or bulk-copy failure in eRscMaster without skipping
            ' the progress updates. The Count check further down then keeps the SQL from being
            ' appended.
            Try

                eDS = cmdSelect.ExecuteDataSet(eRscMaster)

                SmartFileLogger.Instance().WriteToLog("Bulk copy", "Promotion Header", "", "")

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Bulk copy promotion header...")
                Application.DoEvents()

                Using eConnection As New System.Data.SqlClient.SqlConnection(SmartSQLClient.Instance().SmartSQLClientConnectionString)
                    eConnection.Open()

                    ' No column mappings are set, so SqlBulkCopy maps columns by position. The
                    ' select's column order must match CARAcCARPromoHeader's column order.
                    Using eBulkCopy As New Data.SqlClient.SqlBulkCopy(eConnection)
                        ' The timeout is in seconds, so 1800 allows 30 minutes for the copy.
                        eBulkCopy.BulkCopyTimeout = 1800
                        eBulkCopy.DestinationTableName = "CARAcCARPromoHeader"
                        eBulkCopy.WriteToServer(eDS.Tables(0))
                    End Using
                End Using
            Catch ex As Exception
                eRscMaster.Add(ex.ToString())
            End Try

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Appends SQL only when no error exists so far.
            If eRscMaster.Count = 0 Then
                Dim eSB As New StringBuilder
                eSB.AppendLine("SET NOCOUNT ON")
                ' With XACT_ABORT ON, a runtime error in any later statement of the batch rolls
                ' back the whole transaction, including the truncates.
                eSB.AppendLine("SET XACT_ABORT ON")
                eSB.AppendLine("BEGIN TRAN")
                ' The live table is emptied and refilled from the staging table inside the same
                ' transaction, so a rollback restores the previous rows.
                eSB.AppendLine("TRUNCATE Table AcCARPromoHeader")
                eSB.AppendLine("Insert Into AcCARPromoHeader")
                eSB.AppendLine("(AcCARPromoHeaderID,BonusBuyProfile,AcLocationID,BonusBuyNumber,BonusBuyDescription,StartDate,EndDate,ActiveStatus,AcCurrencyID,MinValue,MaxLimit,IsStoreWide,PromoHeaderID,PromoHeaderDesc,PromoMasterID,PromoMasterDesc,AcCompanyID,CreateDate,CreateBy,EditDate,EditBy,CreationDate,ChangeDate,Stamp,IsAutoApply,IsNonCoExist,IsMemberOnly,IsTierPricing,IsStampPromotion,AcINCardStampID)")
                eSB.AppendLine("Select AcCARPromoHeaderID,BonusBuyProfile,AcLocationID,BonusBuyNumber,BonusBuyDescription,StartDate,EndDate,ActiveStatus,AcCurrencyID,MinValue,MaxLimit,IsStoreWide,PromoHeaderID,PromoHeaderDesc,PromoMasterID,PromoMasterDesc,AcCompanyID,CreateDate,CreateBy,EditDate,EditBy,CreationDate,ChangeDate,Stamp,IsAutoApply,IsNonCoExist,IsMemberOnly,IsTierPricing,IsStampPromotion,AcINCardStampID")
                eSB.AppendLine("From CARAcCARPromoHeader")

                FSQLString.AppendLine(eSB.ToString)
            End If

        Catch ex As Exception
            eRscMaster.Add(ex.ToString)
        Finally
            ' Forces the bar to full even when an exception cut the steps short.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("Done promotion header.{0}{1}", ControlChars.NewLine, eRscMaster.Text), String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance().WriteToLog("Done promotion header.", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the header step, for buy items staged in CARAcCARPromoBuyItems. Its SQL has
    ''' no BEGIN TRAN or COMMIT of its own and relies on the surrounding header and get-item parts.
    ''' </summary>
    Public Sub DoPromotionBuyItems(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String)
        ' If the header step failed, this exits early, so the buy-item SQL is never appended
        ' without a preceding BEGIN TRAN.
        If eRscMaster.Count > 0 Then Exit Sub

        Dim cmdSelect As New SmartCommand("Exec pfSyncAcCARPromoBuyItemsSelect @AcLocationID#s, @POSDate#d")
        cmdSelect.SetParameter("AcLocationID", strLocationID)
        cmdSelect.SetParameter("POSDate", Today.Date)

        SmartFileLogger.Instance().WriteToLog("Start (Download)", "Promotion Buy Items", "", "")

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting promotion buy items...")

        Application.DoEvents()

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 4)

        Try
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            SmartSQLClient.Instance.DropAndCreateTableAcCARPromoBuyItems()

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim eDS As New DataSet("MyDataSet")

            Try
                eDS = cmdSelect.ExecuteDataSet(eRscMaster)

                SmartFileLogger.Instance().WriteToLog("Bulk copy", "Promotion Buy Items", "", "")

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Bulk copy promotion buy items...")
                Application.DoEvents()

                Using eConnection As New System.Data.SqlClient.SqlConnection(SmartSQLClient.Instance().SmartSQLClientConnectionString)
                    eConnection.Open()

                    ' Columns are mapped by ordinal, so the select's output order must match the
                    ' staging table's column order.
                    Using eBulkCopy As New Data.SqlClient.SqlBulkCopy(eConnection)
                        ' The timeout is 1800 seconds, which is 30 minutes.
                        eBulkCopy.BulkCopyTimeout = 1800
                        eBulkCopy.DestinationTableName = "CARAcCARPromoBuyItems"
                        eBulkCopy.WriteToServer(eDS.Tables(0))
                    End Using
                End Using
            Catch ex As Exception
                eRscMaster.Add(ex.ToString())
            End Try

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' The buy-item statements land between the header's BEGIN TRAN and the get-item COMMIT
            ' in FSQLString.
            If eRscMaster.Count = 0 Then
                Dim eSB As New StringBuilder
                eSB.AppendLine("TRUNCATE Table AcCARPromoBuyItems")
                eSB.AppendLine("Insert Into AcCARPromoBuyItems")
                eSB.AppendLine("(AcCARPromoBuyItemsID,AcCARPromoHeaderID,BonusBuyNumber,AcLocationID,AcCompanyID,AcStockID,AcStockUOMID,Quantity,PrerequisiteType,AcStockGroupID,LinkCategory,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                eSB.AppendLine("Select AcCARPromoBuyItemsID,AcCARPromoHeaderID,BonusBuyNumber,AcLocationID,AcCompanyID,AcStockID,AcStockUOMID,Quantity,PrerequisiteType,AcStockGroupID,LinkCategory,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                eSB.AppendLine("From CARAcCARPromoBuyItems")

                FSQLString.AppendLine(eSB.ToString)
            End If

        Catch ex As Exception
            eRscMaster.Add(ex.ToString)
        Finally
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("Done promotion buy items.{0}{1}", ControlChars.NewLine, eRscMaster.Text), String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance().WriteToLog("Done promotion buy items.", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for get items staged in CARAcCARPromoGetItems. Its SQL closes the transaction
    ''' the header step opened.
    ''' </summary>
    Public Sub DoPromotionGetItems(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String)
        ' Exiting here when errors exist also means no COMMIT is appended. SynchronizeData then
        ' skips DoExecuteDatabase because the error list is non-empty.
        If eRscMaster.Count > 0 Then Exit Sub

        Dim cmdSelect As New SmartCommand("Exec pfSyncAcCARPromoGetItemsSelect @AcLocationID#s, @POSDate#d")
        cmdSelect.SetParameter("AcLocationID", strLocationID)
        cmdSelect.SetParameter("POSDate", Today.Date)

        SmartFileLogger.Instance().WriteToLog("Start (Download)", "Promotion Get Items", "", "")

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting promotion get items...")

        Application.DoEvents()

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 4)

        Try
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            SmartSQLClient.Instance.DropAndCreateTableAcCARPromoGetItems()

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim eDS As New DataSet("MyDataSet")

            Try
                eDS = cmdSelect.ExecuteDataSet(eRscMaster)

                SmartFileLogger.Instance().WriteToLog("Bulk copy", "Promotion Get Items", "", "")

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Bulk copy promotion get items...")
                Application.DoEvents()

                Using eConnection As New System.Data.SqlClient.SqlConnection(SmartSQLClient.Instance().SmartSQLClientConnectionString)
                    eConnection.Open()

                    ' With no column mappings, the copy goes by column position into
                    ' CARAcCARPromoGetItems.
                    Using eBulkCopy As New Data.SqlClient.SqlBulkCopy(eConnection)
                        ' The timeout is 1800 seconds, which is 30 minutes.
                        eBulkCopy.BulkCopyTimeout = 1800
                        eBulkCopy.DestinationTableName = "CARAcCARPromoGetItems"
                        eBulkCopy.WriteToServer(eDS.Tables(0))
                    End Using
                End Using
            Catch ex As Exception
                eRscMaster.Add(ex.ToString())
            End Try

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' As in the other steps, an earlier error keeps this SQL, including the COMMIT, out of
            ' the script.
            If eRscMaster.Count = 0 Then
                Dim eSB As New StringBuilder
                eSB.AppendLine("TRUNCATE Table AcCARPromoGetItems")
                eSB.AppendLine("Insert Into AcCARPromoGetItems")
                eSB.AppendLine("(AcCARPromoGetItemsID,AcCARPromoHeaderID,BonusBuyNumber,AcLocationID,AcCompanyID,AcStockID,AcStockUOMID,Quantity,DiscountType,DiscountValue,PrerequisiteType,AcStockGroupID,LinkCategory,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                eSB.AppendLine("Select AcCARPromoGetItemsID,AcCARPromoHeaderID,BonusBuyNumber,AcLocationID,AcCompanyID,AcStockID,AcStockUOMID,Quantity,DiscountType,DiscountValue,PrerequisiteType,AcStockGroupID,LinkCategory,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                eSB.AppendLine("From CARAcCARPromoGetItems")
                ' Commits the transaction opened by the header section, so all three
                ' truncate-and-insert pairs take effect together.
                eSB.AppendLine("COMMIT")

                FSQLString.AppendLine(eSB.ToString)
            End If

        Catch ex As Exception
            eRscMaster.Add(ex.ToString)
        Finally
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("Done promotion get items.{0}{1}", ControlChars.NewLine, eRscMaster.Text), String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance().WriteToLog("Done promotion get items.", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Runs the accumulated script against the POS database and merges any errors into eRscMaster.
    ''' SynchronizeData calls it only when all previous steps succeeded.
    ''' </summary>
    Public Sub DoExecuteDatabase(ByRef eRscMaster As SmartAccErrMsgList, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl)
        SmartFileLogger.Instance().WriteToLog("Applying promotion to POS database", String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying promotion to POS...")
        Application.DoEvents()
        Try
            ' The whole script, from SET NOCOUNT ON through COMMIT, is sent as a single command
            ' text.
            Dim eCMD As New SmartSQLClientCommand(FSQLString.ToString)
            Dim eErrMsgList As New SmartAccErrMsgList

            ' Errors are collected in a local list first and copied into eRscMaster as one text
            ' entry.
            eCMD.ExecuteNonQueryCommandAsync(eErrMsgList)
            Application.DoEvents()

            If eErrMsgList.Count > 0 Then
                eRscMaster.Add(eErrMsgList.Text)
            End If

        Catch ex As Exception
            ' An exception is both logged and added to the shared list, but only its Message is
            ' kept, not the stack trace the other steps record.
            SmartFileLogger.Instance().WriteToLog(String.Format("Applying promotion to POS database. {0}{1}", ControlChars.NewLine, ex.Message), String.Format("{0} ({1})", "Promotion Download", SyncProcessBatchID), "", "")
            eRscMaster.Add(ex.Message)
        End Try

    End Sub

End Class
