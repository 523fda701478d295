' Downloads Grab Mart store and menu setup from the server and writes it into the local SQL Server
' database. SynchronizeData first checks the POS and DynaMod version gate, then calls
' GrabMartStoreDownload and GrabMartMasterDownload in that order, sharing one DataSet and one
' error list. The store stage asks the server to run a select procedure into a zip, downloads it,
' extracts the xml, names its five tables, and upserts stores with their location rows. The master
' stage reads the other three named tables from the same DataSet and upserts them row by row. Each
' stage runs only while the shared error list is still empty.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports ComponentSoft.IO
Imports ComponentSoft.Compression
Imports DevExpress.XtraEditors
Imports RemObjects.SDK
Imports RemObjects.SDK.Types

''' <summary>
''' Runs one Grab Mart menu batch sync. IsFreshDownloadAll decides between a full refresh and an
''' update-only pull.
''' </summary>
Public Class SyncGrabMartMenuBatchInfo
    Inherits SmartSync
    ''' <summary>
    ''' Replaced with a new value on each GrabMartStoreDownload call before the server builds the
    ''' file. The one ID names the server-side zip, the local zip and the extracted xml, so all
    ''' three can be found and removed together.
    ''' </summary>
    Private FTargetDownloadFileID As String = String.Format("GrabMartMenuBatch-{0}", Guid.NewGuid.ToString)
    ''' <summary>
    ''' Folder under the application directory. The trailing backslash lets file names be appended
    ''' directly with &amp;.
    ''' </summary>
    Private FTargetDownloadDirectory As String = String.Format("{0}\Download\", My.Application.Info.DirectoryPath)

    ''' <summary>
    ''' DownloadAll becomes IsFreshDownloadAll. True sends IsUpdateOnly = N, truncates the three
    ''' master tables before loading, and deletes local stores missing from the download. False only
    ''' sends updates and keeps existing rows.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        MyBase.New()
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point for the batch. It writes paired Start and End log entries tagged with
    ''' SyncProcessBatchID, and reports every problem through eRscMaster instead of throwing.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Both the POS and DynaMod versions must be at or above the same threshold text. If not, a
        ' message showing both current versions is added and the method returns before logging or
        ' touching any database.
        If Not ((SmartUpdaterInfo.Instance.POSVersion >= "2026.2 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersion >= "2026.2 Build 0000")) Then
            eRscMaster.AddFmt("Required version DynaMod (2026.2 Build 0000) and POS (2026.2 Build 0000) or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", vbCrLf, SmartUpdaterInfo.Instance.DynaModVersion, SmartUpdaterInfo.Instance.POSVersion)
            Application.DoEvents()
            Exit Sub
        End If

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Grab Mart Menu Batch Download", Me.SyncProcessBatchID), "", "")
        Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Shared between the two stages. The store stage fills it and renames its tables, and the
        ' master stage looks those tables up by the new names, so the calls below must stay in
        ' this order.
        Dim myDs As New DataSet("MyDataSet")
        GrabMartStoreDownload(pbarMaster, lblProgressStatus, eRscMaster, myDs)
        GrabMartMasterDownload(pbarMaster, lblProgressStatus, eRscMaster, myDs)
        ' Resets the status label once both stages are done, whether or not they succeeded.
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()

        ' The End entry carries the collected error text when any stage reported a problem, so the
        ' log alone shows why a batch failed.
        If (eRscMaster.Count > 0) Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Grab Mart Menu Batch Download", Me.SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Grab Mart Menu Batch Download", Me.SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Has two phases. First it fetches the server result set as a zipped xml file and loads it
    ''' into myDs. Then, only if no error has been recorded, it upserts AcGrabMartStore2 and its
    ''' location rows, and on a full refresh it deletes stores the server no longer returns.
    ''' </summary>
    Private Sub GrabMartStoreDownload(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' The #s suffix marks placeholders that SmartCommand fills through SetParameter.
        ' GenerateScript later turns the command into the script text the server executes.
        Dim myC As SmartCommand = New SmartCommand("Exec pfSyncGrabMartSelectAll @AcCompanyID#s, @AcLocationID#s, @IsUpdateOnly#s, @AcClientSocketID#s")
        myC.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        myC.SetParameter("AcLocationID", POSCounterUpload)
        ' Tells the server procedure whether to return everything (N, full refresh) or only
        ' changed rows (Y).
        If (Me.IsFreshDownloadAll = True) Then
            myC.SetParameter("IsUpdateOnly", "N")
        Else
            myC.SetParameter("IsUpdateOnly", "Y")
        End If
        myC.SetParameter("AcClientSocketID", Me.AcClientSocketID)

        Try
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' Combines the client socket ID with a fresh GUID, so repeated runs and other clients
            ' never reuse a server-side or local file name.
            Me.FTargetDownloadFileID = String.Format("{0}-GrabMartMenuBatch-{1}", Me.AcClientSocketID, Guid.NewGuid.ToString)
            ' The server runs the generated script against the login database and compresses the
            ' result into a file named after the ID. The connection string is rewritten into
            ' ADO.NET key names. For example, "MSSQL.NET?Server=A;Database=B;UserID=C" becomes
            ' "Data Source=A;Initial Catalog=B;User ID=C".
            SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(myC.GenerateScript(myC.SQL), Me.FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

            ' The folder must exist before the FileStream below can create the zip in it.
            If (Not Directory.Exists(FTargetDownloadDirectory)) Then
                Directory.CreateDirectory(FTargetDownloadDirectory)
            End If

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Fetches the zip that CompressDataToFile produced. Its name is the same ID plus .zip.
            Dim b As Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")

            ' When no data comes back, no local zip is written. The extraction and ReadXml steps
            ' below rely on that file being there, and any exception they raise is caught and
            ' recorded below.
            If (Not b Is Nothing) Then
                ' FileMode.Create overwrites a leftover file of the same name instead of failing.
                Using fs As FileStream = New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                    b.SaveToStream(fs)
                    fs.Flush()
                    fs.Close()
                End Using
            End If

            Using CSZip As Zip = New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                ' Extracts only files that match "*.xml" and overwrites files that already exist
                ' in the download folder.
                Dim targetOptions As TransferOptions = New TransferOptions(False, True, True, "*.xml", FileExistsResolveAction.Overwrite, SymlinksResolveAction.DoNothing, True)
                CSZip.ExtractAll(Me.FTargetDownloadDirectory, targetOptions)
                CSZip.Close()
            End Using

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' Expects the extracted xml to carry the same ID as its file name. ReadXml adds the
            ' tables to myDs in the order they appear in the file.
            myDs.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
            ' Tables are named by position. Positions 0 to 4 must match the order of the result
            ' sets the server procedure returns, or every later lookup by name reads the wrong
            ' data.
            myDs.Tables(0).TableName = "AcGrabMartStore2"
            myDs.Tables(1).TableName = "AcGrabMartStore2LocationAs"
            myDs.Tables(2).TableName = "AcGrabMartItem"
            myDs.Tables(3).TableName = "AcGrabMartModifierItem"
            myDs.Tables(4).TableName = "AcGrabMartSellingTimePlanCategoryItemAs"
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
        Catch ex As Exception
            ' Any failure during fetch or load is stored as text rather than thrown. The error
            ' count then stops both the apply phase below and the master stage.
            erscMaster.Add(ex.ToString)
        Finally
            ' Runs on success and on failure. It removes the local zip and xml and asks the server
            ' to remove its copy, so nothing is left behind under this ID.
            If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
            If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
            SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try

        ' Skips the apply phase if anything, from this call or earlier, is already in the shared
        ' error list.
        If (erscMaster.Count = 0) Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting grab mart store data..."))
            Application.DoEvents()
            Dim oTable As DataTable = myDs.Tables("AcGrabMartStore2")
            Dim HasTerminal As Boolean = False

            Try
                ' Checks whether the location procedure in this database declares an @AcTerminalID
                ' parameter. The same client can then call both older and newer forms of the
                ' procedure.
                Dim sqlPar As SmartSQLClientCommand = New SmartSQLClientCommand("Select name From sys.parameters Where object_id = OBJECT_ID('dbo.pfSyncAcGrabMartStore2LocationAsAddNewUpdateExists')")
                Dim erscTemp As SmartAccErrMsgList = New SmartAccErrMsgList
                Dim oTblPara As DataTable = sqlPar.ExecuteDataTable(erscTemp)

                ' Errors from this probe go to a private list, so a failed probe only turns the
                ' terminal parameter off and does not stop the sync.
                If ((Not oTblPara Is Nothing) AndAlso (erscTemp.Count = 0)) Then
                    For Each vRow As DataRow In oTblPara.Rows()
                        If (String.Equals(vRow.Item("name").ToString, "@AcTerminalID", StringComparison.OrdinalIgnoreCase) = True) Then
                            HasTerminal = True
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                HasTerminal = False
            End Try

            Dim pos As Integer = 0
            ' The bar is reused as a per-row counter. Its maximum is the store row count and it
            ' restarts at 0.
            Dim posLast As Integer = oTable.Rows.Count
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posLast)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart store data..."))
            Application.DoEvents()

            ' One stored-procedure upsert per downloaded store. Its location rows follow right
            ' after it, so a store is always written before its own location rows.
            For Each oRow As DataRow In oTable.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                pos += 1
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart store data [{0}/{1}]...", pos.ToString, posLast.ToString))
                Application.DoEvents()
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.StoredProcedure
                mySql.CommandText = "pfSyncAcGrabMartStore2AddNewUpdateExists"
                ' Each call may run up to 120 seconds before ADO.NET gives up.
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    sqlCmd.Parameters.Add("@AcGrabMartStoreID", SqlDbType.NVarChar).Value = oRow("AcGrabMartStoreID").ToString
                    sqlCmd.Parameters.Add("@AcGrabMartStoreDesc", SqlDbType.NVarChar).Value = oRow("AcGrabMartStoreDesc").ToString
                    sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = oRow("AcCompanyID").ToString
                    sqlCmd.Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = oRow("IsSandBox").ToString
                    sqlCmd.Parameters.Add("@GrabMartAPIUrl", SqlDbType.NVarChar).Value = oRow("GrabMartAPIUrl").ToString
                    sqlCmd.Parameters.Add("@GrabMartCurrencyID", SqlDbType.NVarChar).Value = oRow("GrabMartCurrencyID").ToString
                    sqlCmd.Parameters.Add("@GrabMartClientID", SqlDbType.NVarChar).Value = oRow("GrabMartClientID").ToString
                    sqlCmd.Parameters.Add("@GrabMartClientSecret", SqlDbType.NVarChar).Value = oRow("GrabMartClientSecret").ToString
                    sqlCmd.Parameters.Add("@AccessToken", SqlDbType.NVarChar).Value = oRow("AccessToken").ToString
                    ' The Int and DateTime columns here are converted without a DBNull check. The
                    ' downloaded rows are expected to hold values for them, and Convert throws on
                    ' DBNull.
                    sqlCmd.Parameters.Add("@AccessTokenExpiredIn", SqlDbType.Int).Value = Convert.ToInt32(oRow("AccessTokenExpiredIn"))
                    sqlCmd.Parameters.Add("@AccessTokenLastGeneratedDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("AccessTokenLastGeneratedDate"))
                    sqlCmd.Parameters.Add("@AccessTokenExpiryDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("AccessTokenExpiryDate"))
                    sqlCmd.Parameters.Add("@DefaultMenuItemImageUrl", SqlDbType.NVarChar).Value = oRow("DefaultMenuItemImageUrl").ToString
                    sqlCmd.Parameters.Add("@DefaultPriceLevel", SqlDbType.Int).Value = Convert.ToInt32(oRow("DefaultPriceLevel"))
                    sqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oRow("IsActive").ToString
                    sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oRow("CreateBy").ToString
                    sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("CreateDate"))
                    sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oRow("EditBy").ToString
                    sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("EditDate"))
                    sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oRow("Stamp"))
                    Dim tmpErr As SmartAccErrMsgList = New SmartAccErrMsgList
                    ' .Result blocks until the async call finishes. A failed row adds its error
                    ' text, and the loop keeps going with the next rows.
                    tmpErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result

                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If

                    ' Picks this store's location rows from the downloaded
                    ' AcGrabMartStore2LocationAs table. The filter text is built by
                    ' SmartCommand.GenerateScript and passed to DataTable.Select.
                    Dim sAcGrabMartStoreID As String = oRow("AcGrabMartStoreID").ToString
                    Dim tmpBR As SmartCommand = New SmartCommand("AcGrabMartStoreID = @AcGrabMartStoreID#s")
                    tmpBR.SetParameter("AcGrabMartStoreID", sAcGrabMartStoreID)
                    Dim oTblItemAs As DataTable = myDs.Tables("AcGrabMartStore2LocationAs")
                    Dim listDR As DataRow() = oTblItemAs.Select(tmpBR.GenerateScript)

                    ' Location rows whose store ID matches no downloaded store are never reached
                    ' by this loop, so they are not applied.
                    For Each dr As DataRow In listDR
                        Dim mySqlAs As New SqlClient.SqlCommand
                        mySqlAs.CommandType = CommandType.StoredProcedure
                        mySqlAs.CommandText = "pfSyncAcGrabMartStore2LocationAsAddNewUpdateExists"
                        mySqlAs.CommandTimeout = 120

                        Using sqlCmdAs As SqlClient.SqlCommand = mySqlAs
                            With sqlCmdAs.Parameters
                                .Add("@AcGrabMartStoreLocationAsID", SqlDbType.NVarChar).Value = dr("AcGrabMartStoreLocationAsID").ToString
                                .Add("@AcGrabMartStoreID", SqlDbType.NVarChar).Value = dr("AcGrabMartStoreID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = dr("AcLocationID").ToString
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString
                                .Add("@IsTemperoryPause", SqlDbType.NVarChar).Value = dr("IsTemperoryPause").ToString
                                ' A pause window may be open-ended. A null timestamp is passed on
                                ' as DBNull rather than converted.
                                .Add("@PauseTimestampFrom", SqlDbType.DateTime).Value = If(IsDBNull(dr("PauseTimestampFrom")), DBNull.Value, Convert.ToDateTime(dr("PauseTimestampFrom")))
                                .Add("@PauseTimestampTo", SqlDbType.DateTime).Value = If(IsDBNull(dr("PauseTimestampTo")), DBNull.Value, Convert.ToDateTime(dr("PauseTimestampTo")))
                                .Add("@GrabStoreTypeID", SqlDbType.NVarChar).Value = dr("GrabStoreTypeID").ToString
                                .Add("@GrabMartStoreID", SqlDbType.NVarChar).Value = dr("GrabMartStoreID").ToString
                                .Add("@GrabMartStoreName", SqlDbType.NVarChar).Value = dr("GrabMartStoreName").ToString
                                .Add("@GrabMartTaxPercent", SqlDbType.Decimal).Value = dr("GrabMartTaxPercent").ToString
                                .Add("@GrabMartOrderAcceptanceTypeID", SqlDbType.NVarChar).Value = dr("GrabMartOrderAcceptanceTypeID").ToString
                                .Add("@GrabMartOrderDeliveredBy", SqlDbType.NVarChar).Value = dr("GrabMartOrderDeliveredBy").ToString
                                .Add("@GrabMartOrderDeliveryFee", SqlDbType.Decimal).Value = dr("GrabMartOrderDeliveryFee").ToString
                                .Add("@POSApiUrl", SqlDbType.NVarChar).Value = dr("POSApiUrl").ToString
                                .Add("@POSApiUserID", SqlDbType.NVarChar).Value = dr("POSApiUserID").ToString
                                .Add("@POSApiUserPassword", SqlDbType.NVarChar).Value = dr("POSApiUserPassword").ToString
                                .Add("@POSApiKey", SqlDbType.NVarChar).Value = dr("POSApiKey").ToString

                                ' Added only when the procedure declares the parameter and the
                                ' downloaded table has the column. If either is missing, the call
                                ' uses the procedure's shorter signature.
                                If (HasTerminal = True AndAlso oTblItemAs.Columns.Contains("AcTerminalID")) Then
                                    ' A null terminal is passed on as DBNull, so the database
                                    ' keeps the difference between "no terminal" and an empty ID.
                                    .Add("@AcTerminalID", SqlDbType.NVarChar).Value = If(IsDBNull(dr("AcTerminalID")), DBNull.Value, dr("AcTerminalID").ToString)
                                End If

                                .Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))
                            End With

                            ' Reuses the store row's error list variable. Each location call
                            ' replaces it, so only this call's errors are appended.
                            tmpErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmdAs).Result

                            If (tmpErr.Count > 0) Then
                                erscMaster.Add(tmpErr.Text)
                            End If
                        End Using
                    Next
                End Using
            Next

            ' Only a full refresh removes local stores. An update-only pull carries just the
            ' changed rows, so a missing store there does not mean it was deleted.
            If (Me.IsFreshDownloadAll = True) Then
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists store if any..."))
                Application.DoEvents()

                ' Deletion runs only when the whole apply went cleanly. A partial failure then
                ' cannot cause valid local stores to be removed.
                If (erscMaster.Count = 0) Then
                    Dim sSQLAll As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcGrabMartStoreID From AcGrabMartStore2")
                    ' Errors from reading the local store list go straight into the master list.
                    ' In that case allDs is what the helper returns on failure.
                    Dim allDs As DataTable = sSQLAll.ExecuteDataTable(erscMaster)

                    ' Each local store ID is looked up in the downloaded store table. For example,
                    ' with local S1, S2, S3 and downloaded S1, S3, only S2 has zero matches and
                    ' gets deleted.
                    For Each oR1 As DataRow In allDs.Rows
                        Dim tmpBR As SmartCommand = New SmartCommand("AcGrabMartStoreID=@AcGrabMartStoreID#s")
                        tmpBR.SetParameter("AcGrabMartStoreID", oR1.Item("AcGrabMartStoreID").ToString)
                        Dim oDR As DataRow() = oTable.Select(tmpBR.GenerateScript)

                        If (oDR.Length = 0) Then
                            Dim sb As New StringBuilder
                            ' Child location rows are deleted before the store row they refer to,
                            ' in one script that uses the same parameter for both statements.
                            sb.AppendLine("Delete AcGrabMartStore2LocationAs Where AcGrabMartStoreID=@AcGrabMartStoreID#s")
                            sb.AppendLine("Delete AcGrabMartStore2 Where AcGrabMartStoreID=@AcGrabMartStoreID#s")
                            Dim sSQL As SmartSQLClientCommand = New SmartSQLClientCommand(sb.ToString)
                            sSQL.SetParameter("AcGrabMartStoreID", oR1.Item("AcGrabMartStoreID").ToString)
                            sSQL.ExecuteNonQueryCommand(erscMaster)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the three menu tables that the store stage loaded into myDs: items, modifier items,
    ''' and selling-time-plan category item links. On a full refresh each table is truncated first.
    ''' Every row is then upserted through its own stored procedure, and row errors collect without
    ''' stopping the loop.
    ''' </summary>
    Private Sub GrabMartMasterDownload(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim sCompanyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload()
        Dim sLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' When the list is empty, the store stage has read and named the tables looked up below.
        ' Any earlier error skips this whole stage.
        If (erscMaster.Count = 0) Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting grab mart master setup data..."))
            Application.DoEvents()

            'AcGrabMartItem
            Dim oTable As DataTable = myDs.Tables("AcGrabMartItem")

            ' On a full refresh the local table is emptied first, so after loading it holds
            ' exactly the downloaded rows. A truncate error is recorded, but loading still goes
            ' ahead.
            If (Me.IsFreshDownloadAll = True) Then
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.Text
                mySql.CommandText = "TRUNCATE TABLE AcGrabMartItem"
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    Dim tmpErr As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If
                End Using
            End If

            ' Same progress pattern as the store loop: the bar restarts at 0 with this table's row
            ' count as its maximum, and the label shows [current/total].
            Dim pos As Integer = 0
            Dim posLast As Integer = oTable.Rows.Count
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posLast)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart Item setup data..."))
            Application.DoEvents()

            For Each oRow As DataRow In oTable.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                pos += 1
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart Item setup data [{0}/{1}]...", pos.ToString, posLast.ToString))
                Application.DoEvents()
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.StoredProcedure
                mySql.CommandText = "pfSyncAcGrabMartItemAddNewUpdateExists"
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    sqlCmd.Parameters.Add("@AcGrabMartItemID", SqlDbType.NVarChar).Value = oRow("AcGrabMartItemID").ToString
                    sqlCmd.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = oRow("AcStockID").ToString
                    sqlCmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = oRow("AcStockUOMID").ToString
                    sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = oRow("AcCompanyID").ToString
                    ' Optional item attributes keep their nulls as DBNull. Only the ID, audit and
                    ' Stamp columns are required to hold values.
                    sqlCmd.Parameters.Add("@GrabMartItemPrice", SqlDbType.Decimal).Value = If(IsDBNull(oRow("GrabMartItemPrice")), DBNull.Value, Convert.ToDecimal(oRow("GrabMartItemPrice")))
                    sqlCmd.Parameters.Add("@IsSpecialTypeItem", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("IsSpecialTypeItem")), DBNull.Value, oRow("IsSpecialTypeItem").ToString)
                    sqlCmd.Parameters.Add("@SpecialType", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("SpecialType")), DBNull.Value, oRow("SpecialType").ToString)
                    sqlCmd.Parameters.Add("@MaxCount", SqlDbType.Int).Value = If(IsDBNull(oRow("MaxCount")), DBNull.Value, Convert.ToInt32(oRow("MaxCount")))
                    sqlCmd.Parameters.Add("@WeightUnit", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("WeightUnit")), DBNull.Value, oRow("WeightUnit").ToString)
                    sqlCmd.Parameters.Add("@WeightValue", SqlDbType.Decimal).Value = If(IsDBNull(oRow("WeightValue")), DBNull.Value, Convert.ToDecimal(oRow("WeightValue")))
                    sqlCmd.Parameters.Add("@WeightCount", SqlDbType.Int).Value = If(IsDBNull(oRow("WeightCount")), DBNull.Value, Convert.ToInt32(oRow("WeightCount")))
                    sqlCmd.Parameters.Add("@SoldByWeight", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("SoldByWeight")), DBNull.Value, oRow("SoldByWeight").ToString)
                    sqlCmd.Parameters.Add("@SellingUOMLen", SqlDbType.Decimal).Value = If(IsDBNull(oRow("SellingUOMLen")), DBNull.Value, Convert.ToDecimal(oRow("SellingUOMLen")))
                    sqlCmd.Parameters.Add("@SellingUOMWidth", SqlDbType.Decimal).Value = If(IsDBNull(oRow("SellingUOMWidth")), DBNull.Value, Convert.ToDecimal(oRow("SellingUOMWidth")))
                    sqlCmd.Parameters.Add("@SellingUOMHeight", SqlDbType.Decimal).Value = If(IsDBNull(oRow("SellingUOMHeight")), DBNull.Value, Convert.ToDecimal(oRow("SellingUOMHeight")))
                    sqlCmd.Parameters.Add("@SellingUOMWeight", SqlDbType.Decimal).Value = If(IsDBNull(oRow("SellingUOMWeight")), DBNull.Value, Convert.ToDecimal(oRow("SellingUOMWeight")))
                    sqlCmd.Parameters.Add("@MenuItemName", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("MenuItemName")), DBNull.Value, oRow("MenuItemName").ToString)
                    sqlCmd.Parameters.Add("@MenuItemDescription", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("MenuItemDescription")), DBNull.Value, oRow("MenuItemDescription").ToString)
                    sqlCmd.Parameters.Add("@MenuItemImageUrl", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("MenuItemImageUrl")), DBNull.Value, oRow("MenuItemImageUrl").ToString)
                    sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oRow("CreateBy").ToString
                    ' Audit dates and Stamp are converted directly and must be non-null in the
                    ' downloaded data.
                    sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("CreateDate"))
                    sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oRow("EditBy").ToString
                    sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("EditDate"))
                    sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oRow("Stamp"))
                    Dim tmpErr As SmartAccErrMsgList = New SmartAccErrMsgList
                    tmpErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result

                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If
                End Using
            Next

            Application.DoEvents()

            'AcGrabMartModifierItem
            Dim oTableMI As DataTable = myDs.Tables("AcGrabMartModifierItem")

            ' Same truncate-then-load rule as the item table, applied to modifier items.
            If (Me.IsFreshDownloadAll = True) Then
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.Text
                mySql.CommandText = "TRUNCATE TABLE AcGrabMartModifierItem"
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    Dim tmpErr As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If
                End Using
            End If

            pos = 0
            posLast = oTableMI.Rows.Count
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posLast)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart Modifier Item setup data..."))
            Application.DoEvents()

            ' Each modifier item row is upserted on its own. A failure adds its text to the shared
            ' list and the loop moves on.
            For Each oRow As DataRow In oTableMI.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                pos += 1
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart Modifier Item setup data [{0}/{1}]...", pos.ToString, posLast.ToString))
                Application.DoEvents()
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.StoredProcedure
                mySql.CommandText = "pfSyncAcGrabMartModifierItemAddNewUpdateExists"
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    sqlCmd.Parameters.Add("@AcGrabMartModifierItemID", SqlDbType.NVarChar).Value = oRow("AcGrabMartModifierItemID").ToString
                    sqlCmd.Parameters.Add("@AcGrabMartModifierItemName", SqlDbType.NVarChar).Value = oRow("AcGrabMartModifierItemName").ToString
                    sqlCmd.Parameters.Add("@AcGrabMartModifierGroupID", SqlDbType.NVarChar).Value = oRow("AcGrabMartModifierGroupID").ToString
                    sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = oRow("AcCompanyID").ToString
                    ' Stock link columns may be empty for a modifier, so nulls pass through as
                    ' DBNull.
                    sqlCmd.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("AcStockID")), DBNull.Value, oRow("AcStockID").ToString)
                    sqlCmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("AcStockUOMID")), DBNull.Value, oRow("AcStockUOMID").ToString)
                    sqlCmd.Parameters.Add("@AcStockBarcode", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("AcStockBarcode")), DBNull.Value, oRow("AcStockBarcode").ToString)
                    sqlCmd.Parameters.Add("@AcGrabMartModifierItemAvailableStatus", SqlDbType.NVarChar).Value = If(IsDBNull(oRow("AcGrabMartModifierItemAvailableStatus")), DBNull.Value, oRow("AcGrabMartModifierItemAvailableStatus").ToString)
                    sqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oRow("IsActive").ToString
                    ' The modifier price has no null check and must hold a value in every
                    ' downloaded row.
                    sqlCmd.Parameters.Add("@ModifierItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(oRow("ModifierItemPrice"))
                    sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oRow("CreateBy").ToString
                    sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("CreateDate"))
                    sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oRow("EditBy").ToString
                    sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("EditDate"))
                    sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oRow("Stamp"))
                    Dim tmpErr As SmartAccErrMsgList = New SmartAccErrMsgList
                    tmpErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result

                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If
                End Using
            Next

            Application.DoEvents()

            'AcGrabMartSellingTimePlanCategoryItemAs
            Dim oTableAs As DataTable = myDs.Tables("AcGrabMartSellingTimePlanCategoryItemAs")

            ' Same truncate-then-load rule for the table linking items to selling-time-plan
            ' categories.
            If (Me.IsFreshDownloadAll = True) Then
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.Text
                mySql.CommandText = "TRUNCATE TABLE AcGrabMartSellingTimePlanCategoryItemAs"
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    Dim tmpErr As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If
                End Using
            End If

            pos = 0
            posLast = oTableAs.Rows.Count
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, posLast)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart selling time plan cagtegory item setup data..."))
            Application.DoEvents()

            ' Each link row ties one AcGrabMartItemID to one category link ID, with an optional
            ' price.
            For Each oRow As DataRow In oTableAs.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                pos += 1
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying grab mart selling time plan cagtegory item setup data [{0}/{1}]...", pos.ToString, posLast.ToString))
                Application.DoEvents()
                Dim mySql As New SqlClient.SqlCommand
                mySql.CommandType = CommandType.StoredProcedure
                mySql.CommandText = "pfSyncAcGrabMartSellingTimePlanCategoryItemAsAddNewUpdateExists"
                mySql.CommandTimeout = 120

                Using sqlCmd As SqlClient.SqlCommand = mySql
                    sqlCmd.Parameters.Add("@AcGrabMartSellingTimePlanCategoryItemAsID", SqlDbType.NVarChar).Value = oRow("AcGrabMartSellingTimePlanCategoryItemAsID").ToString
                    sqlCmd.Parameters.Add("@AcGrabMartSellingTimePlanCategoryAsID", SqlDbType.NVarChar).Value = oRow("AcGrabMartSellingTimePlanCategoryAsID").ToString
                    sqlCmd.Parameters.Add("@AcGrabMartItemID", SqlDbType.NVarChar).Value = oRow("AcGrabMartItemID").ToString
                    ' A missing ItemPrice is sent as DBNull rather than zero, so the stored
                    ' procedure can tell "no override" apart from a price of 0.
                    sqlCmd.Parameters.Add("@ItemPrice", SqlDbType.Decimal).Value = If(IsDBNull(oRow("ItemPrice")), DBNull.Value, Convert.ToDecimal(oRow("ItemPrice")))
                    sqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oRow("IsActive").ToString
                    sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oRow("CreateBy").ToString
                    sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("CreateDate"))
                    sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oRow("EditBy").ToString
                    sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRow("EditDate"))
                    sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oRow("Stamp"))
                    Dim tmpErr As SmartAccErrMsgList = New SmartAccErrMsgList
                    tmpErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result

                    If (tmpErr.Count > 0) Then
                        erscMaster.Add(tmpErr.Text)
                    End If
                End Using
            Next

            ' Gives the UI one last chance to repaint before control returns to SynchronizeData,
            ' which then writes the End log entry.
            Application.DoEvents()
        End If
    End Sub
End Class
