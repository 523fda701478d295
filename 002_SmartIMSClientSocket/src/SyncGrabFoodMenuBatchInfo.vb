' Downloads a zipped XML snapshot of store, menu and selling-time plan tables from the server,
' unpacks it into one DataSet, and writes each row into the local SQL Server database through
' per-row add-or-update stored procedures. SynchronizeData checks the POS and DynaMod versions,
' then runs the store step, the master step and the selling-time step in that order. Only the
' store step downloads from the server; the other two read the tables it named in the shared
' DataSet. All three steps append to one error list, and each later stage skips its work once that
' list holds an entry, so a failed download stops everything after it. Rows dropped on the server
' are removed locally by deleting child links before re-adding them, by emptying whole master
' tables, or by comparing local IDs against the downloaded ones.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports ComponentSoft.Compression
Imports DevExpress.XtraEditors
Imports RemObjects.SDK.Types
Imports SmartAccLibrary

''' <summary>
''' One instance handles one run. The DataSet built by the store step is passed by reference to the
''' two later steps, and the two fields below hold the folder and base file name of the transfer
''' files for the current download.
''' </summary>
Public Class SyncGrabFoodMenuBatchInfo
    Inherits SmartSync

    ''' <summary>
    ''' Base name shared by the server-side zip, the local zip, the extracted XML and the remote
    ''' RemoveFile call. The GUID set here is replaced in GrabFoodStoreDownload by a new value
    ''' prefixed with AcClientSocketID, giving names such as &lt;socket
    ''' id&gt;-GrabFoodMenuBatch-&lt;guid&gt;, to which .zip or .xml is appended.
    ''' </summary>
    Private FTargetDownloadFileID As String = $"GrabFoodMenuBatch-{System.Guid.NewGuid.ToString()}"
    ''' <summary>
    ''' Local working folder under the application directory. The trailing backslash lets file names
    ''' be appended directly, giving paths such as ...\Download\&lt;id&gt;.zip; the folder is
    ''' created on demand just before the zip is written.
    ''' </summary>
    Private FTargetDownloadDirectory As String = $"{My.Application.Info.DirectoryPath}\Download\"

    ''' <summary>
    ''' Stores the caller's flag in the inherited IsFreshDownloadAll property.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point for the whole sync. Download failures are caught and added to eRscMaster rather
    ''' than thrown, so the caller learns about them by checking eRscMaster.Count after the call;
    ''' the progress bar and label are updated along the way.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Both versions are compared as strings against the threshold and both must pass.
        ' Otherwise a formatted message is added, with vbCrLf as {0} and the DynaMod and POS
        ' versions as {1} and {2}, the label shows the requirement, and the method returns before
        ' any log entry or download happens.
        If Not (SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersion >= "2024.4 Build 0000") Then
            eRscMaster.AddFmt("Required DynaMod and POS with version 2024.4 Build 0000 or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", New Object() {vbCrLf, SmartUpdaterInfo.Instance().DynaModVersion, SmartUpdaterInfo.Instance().POSVersion})
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status: Required v2024.4")
            Application.DoEvents()

            Return
        End If

        ' The Start and End entries both carry SyncProcessBatchID, so the two entries of one run
        ' can be matched in the log.
        SmartFileLogger.Instance().WriteToLog("Start", $"Grab Food Menu Batch Download ({SyncProcessBatchID})", "", "")

        SmartSQLClient.Instance().GetPOSCounterUpload()

        ' One DataSet carries the downloaded tables across all three steps. It is filled only by
        ' GrabFoodStoreDownload, which gives its tables the fixed names the later steps look up.
        Dim myDs As New DataSet("MyDataSet")
        ' Order matters: the store step must run first because it fills myDs. If it records an
        ' error, the master and selling-time steps find a non-empty eRscMaster and do nothing.
        GrabFoodStoreDownload(pbarMaster, lblProgressStatus, eRscMaster, myDs)
        GrabFoodMasterDownload(pbarMaster, lblProgressStatus, eRscMaster, myDs)
        GrabFoodSellingTimeByBatch(pbarMaster, lblProgressStatus, eRscMaster, myDs)

        ' Resets the label to a bare Status: once all steps have run, whether they succeeded or
        ' not.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status:")
        Application.DoEvents()

        ' When any step failed, the End entry carries the accumulated error text, so a failed run
        ' can be diagnosed from the log alone.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"Grab Food Menu Batch Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", $"Grab Food Menu Batch Download ({SyncProcessBatchID})", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Downloads the snapshot and applies its store part. Phase one, inside Try, asks the server to
    ''' run the select procedure and compress the result to a file, downloads and unzips that file,
    ''' and loads the XML into myDs under fixed table names; any exception there becomes one error
    ''' entry. Phase two runs only if no error exists: it upserts each store with its location
    ''' links, then deletes local stores missing from the download. Temporary files are removed
    ''' locally and on the server in Finally, whatever the outcome.
    ''' </summary>
    Private Sub GrabFoodStoreDownload(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        ' The POS counter's location ID, together with the company ID, scopes the server query
        ' below.
        Dim myGetPOSAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        ' The result sets of this procedure call become the tables of the XML file read below, so
        ' the thirteen renames there depend on the sets arriving in that order.
        Dim cmdGrabFoodStoreDownload = New SmartCommand("Exec pfSyncAcGrabFoodSellingTimePlanMSelectAll @AcCompanyID#s, @AcLocationID#s")
        cmdGrabFoodStoreDownload.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload())
        cmdGrabFoodStoreDownload.SetParameter("AcLocationID", myGetPOSAcLocationID)

        Try
            ' Four +1 steps mark download progress: before the compress request, before the file
            ' download, after extraction, and after the tables are renamed. The Finally block then
            ' jumps the bar to its maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A fresh ID for every call, so leftovers from an earlier run in the Download folder
            ' or on the server do not collide with this one.
            FTargetDownloadFileID = $"{AcClientSocketID}-GrabFoodMenuBatch-{System.Guid.NewGuid.ToString()}"
            ' The server writes the query result to <FTargetDownloadFileID>.zip. The connection
            ' string from the login service is rewritten into SqlClient keywords, so
            ' MSSQL.NET?Server=S;Database=D;UserID=U becomes Data Source=S;Initial Catalog=D;User
            ' ID=U; any other key passes through unchanged because only these three Replace calls
            ' are applied.
            SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(cmdGrabFoodStoreDownload.GenerateScript(cmdGrabFoodStoreDownload.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
            ' Created here, before the first write into it, because the downloaded zip is saved to
            ' this folder next.
            If Not Directory.Exists(FTargetDownloadDirectory) Then
                Directory.CreateDirectory(FTargetDownloadDirectory)
            End If

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Fetches the compressed file by the same name from the server. When nothing comes
            ' back, no local zip is written, the XML load below cannot find its file, and the
            ' Catch records that failure.
            Dim myCompressedFile As Binary = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile($"{FTargetDownloadFileID}.zip")
            If myCompressedFile IsNot Nothing Then
                ' FileMode.Create overwrites any file of the same name, and the Using block closes
                ' the stream before the zip library opens the file.
                Using zipFileStream As FileStream = New FileStream($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip", FileMode.Create, FileAccess.Write)
                    myCompressedFile.SaveToStream(zipFileStream)
                    zipFileStream.Flush()
                    zipFileStream.Close()
                End Using
            End If

            ' Extracts only *.xml entries into the Download folder, overwriting existing files.
            ' The extracted file is expected to be named <FTargetDownloadFileID>.xml, which is the
            ' path ReadXml opens next.
            Using Zip = New ComponentSoft.Compression.Zip($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip")
                Dim options As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.OverwriteAll)
                Zip.ExtractAll($"{FTargetDownloadDirectory}", options)

                Zip.Close()
            End Using

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' ReadXml loads the tables in file order; indexes 0 to 12 are then given the names
            ' used everywhere else in this class. If the file holds fewer than thirteen tables,
            ' Tables(n) throws, the Catch records it, and every later step is skipped.
            myDs.ReadXml($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.xml")
            myDs.Tables(0).TableName = "AcGrabFoodStore2"
            myDs.Tables(1).TableName = "AcGrabFoodStore2LocationAs"
            myDs.Tables(2).TableName = "AcGrabFoodCategory"
            myDs.Tables(3).TableName = "AcGrabFoodItem"
            myDs.Tables(4).TableName = "AcGrabFoodModifierGroup"
            myDs.Tables(5).TableName = "AcGrabFoodModifierItem"
            myDs.Tables(6).TableName = "AcGrabFoodSellingTimePlanM"
            myDs.Tables(7).TableName = "AcGrabFoodSellingTimePlanLocation"
            myDs.Tables(8).TableName = "AcGrabFoodSellingTimePlanSchM"
            myDs.Tables(9).TableName = "AcGrabFoodSellingTimePlanSchD"
            myDs.Tables(10).TableName = "AcGrabFoodSellingTimePlanCategoryAs"
            myDs.Tables(11).TableName = "AcGrabFoodSellingTimePlanCategoryItemAs"
            myDs.Tables(12).TableName = "AcGrabFoodSellingTimePlanCategoryItemModiferGroupAs"

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
        Catch ex As Exception
            erscMaster.Add(ex.ToString)
        Finally
            ' Cleanup runs on success and failure alike: the local zip and extracted XML are
            ' deleted only if present, then the server copy is removed.
            If System.IO.File.Exists($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip") Then
                System.IO.File.Delete($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip")
            End If

            If System.IO.File.Exists($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.xml") Then
                System.IO.File.Delete($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.xml")
            End If
            ' Removes the server-side zip under the same name that CompressDataToFile used.
            SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile($"{FTargetDownloadFileID}.zip")

            ' Fills the bar before the apply phase resets it to 0 with a new maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try
        ' Applies data only when the download phase recorded no error; otherwise myDs may not hold
        ' the named tables at all.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting grab food store data...")
            Application.DoEvents()

            Dim myDtMaster As DataTable = myDs.Tables("AcGrabFoodStore2")

            Dim myLoop As Integer = 0
            Dim myLoopMax As Integer = myDtMaster.Rows.Count

            ' Each apply loop resets the bar. With 3 store rows the maximum becomes 3 and the bar
            ' reads 1, 2, 3 as rows are processed, while the label shows [1/3], [2/3], [3/3]. With
            ' no rows the loop body never runs and only the removal step follows.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myLoopMax)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying grab food store data...")
            Application.DoEvents()

            For Each myDR As DataRow In myDtMaster.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myLoop += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying grab food store data [{myLoop.ToString}/{myLoopMax.ToString}]...")
                Application.DoEvents()

                ' Each store row gets its own command with a 120-second timeout, and all twenty
                ' columns are passed as typed parameters to the add-or-update procedure.
                Dim mySQLCmd As New SqlCommand
                mySQLCmd.CommandType = CommandType.StoredProcedure
                mySQLCmd.CommandText = "pfSyncAcGrabFoodStore2AddNewUpdateExists"
                mySQLCmd.CommandTimeout = 120

                Using mycmd As SqlCommand = mySQLCmd
                    mycmd.Parameters.Add("@AcGrabFoodStoreID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodStoreID").ToString
                    mycmd.Parameters.Add("@AcGrabFoodStoreDesc", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodStoreDesc").ToString
                    mycmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myDR.Item("AcCompanyID").ToString
                    mycmd.Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = myDR.Item("IsSandBox").ToString
                    mycmd.Parameters.Add("@GrabFoodAPIUrl", SqlDbType.NVarChar).Value = myDR.Item("GrabFoodAPIUrl").ToString
                    mycmd.Parameters.Add("@GrabFoodCurrencyID", SqlDbType.NVarChar).Value = myDR.Item("GrabFoodCurrencyID").ToString
                    mycmd.Parameters.Add("@GrabFoodClientID", SqlDbType.NVarChar).Value = myDR.Item("GrabFoodClientID").ToString
                    mycmd.Parameters.Add("@GrabFoodClientSecret", SqlDbType.NVarChar).Value = myDR.Item("GrabFoodClientSecret").ToString
                    mycmd.Parameters.Add("@AccessToken", SqlDbType.NVarChar).Value = myDR.Item("AccessToken").ToString
                    ' Convert.ToInt32 and Convert.ToDateTime need a value in these columns; a
                    ' DBNull throws InvalidCastException, and because this loop is outside the Try
                    ' the exception leaves SynchronizeData instead of becoming an error entry.
                    mycmd.Parameters.Add("@AccessTokenExpiredIn", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("AccessTokenExpiredIn"))
                    mycmd.Parameters.Add("@AccessTokenLastGeneratedDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("AccessTokenLastGeneratedDate"))
                    mycmd.Parameters.Add("@AccessTokenExpiryDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("AccessTokenExpiryDate"))
                    mycmd.Parameters.Add("@DefaultMenuItemImageUrl", SqlDbType.NVarChar).Value = myDR.Item("DefaultMenuItemImageUrl").ToString
                    mycmd.Parameters.Add("@DefaultPriceLevel", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("DefaultPriceLevel"))
                    mycmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myDR.Item("IsActive").ToString
                    mycmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myDR.Item("CreateBy").ToString
                    mycmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("CreateDate"))
                    mycmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myDR.Item("EditBy").ToString
                    mycmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("EditDate"))
                    mycmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("Stamp"))

                    Dim erscChildItem As New SmartAccErrMsgList
                    ' Result blocks until the command finishes. A failing row adds its message to
                    ' erscMaster but the loop goes on, so one bad store does not stop the others;
                    ' it does skip the stale-store removal and both later steps.
                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                    If erscChildItem.Count > 0 Then
                        erscMaster.Add(erscChildItem.Text)
                    End If

                    ' Filter used with DataTable.Select to pick this store's rows out of the
                    ' downloaded location table.
                    Dim myAcGrabFoodStoreID As String = myDR.Item("AcGrabFoodStoreID").ToString()
                    Dim cmdStoreLocation As New SmartCommand("AcGrabFoodStoreID = @AcGrabFoodStoreID#s")
                    cmdStoreLocation.SetParameter("AcGrabFoodStoreID", myAcGrabFoodStoreID)

                    Dim myDt1 As DataTable = myDs.Tables("AcGrabFoodStore2LocationAs")

                    Dim mySQLCmd1 As New SqlCommand
                    mySQLCmd1.CommandType = CommandType.Text
                    ' All local location links of the store are deleted before the downloaded ones
                    ' are re-added, so a link removed on the server disappears locally. The delete
                    ' runs even if the store upsert above failed.
                    mySQLCmd1.CommandText = "DELETE AcGrabFoodStore2LocationAs WHERE AcGrabFoodStoreID = @AcGrabFoodStoreID"
                    mySQLCmd1.CommandTimeout = 120

                    Using mycmd1 As SqlCommand = mySQLCmd1
                        mycmd1.Parameters.Add("@AcGrabFoodStoreID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodStoreID").ToString

                        erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd1).Result()
                        If erscChildItem.Count > 0 Then
                            erscMaster.Add(erscChildItem.Text)
                        End If
                    End Using

                    ' Re-adds each downloaded location link of this store; a store with no links
                    ' in the download ends with none locally.
                    For Each myDrChild As DataRow In myDt1.Select(cmdStoreLocation.GenerateScript(False))
                        mySQLCmd = New SqlCommand
                        mySQLCmd.CommandType = CommandType.StoredProcedure
                        mySQLCmd.CommandText = "pfSyncAcGrabFoodStore2LocationAsAddNewUpdateExists"
                        mySQLCmd.CommandTimeout = 120

                        Using mycmd2 As SqlCommand = mySQLCmd
                            With mycmd2.Parameters
                                .Add("@AcGrabFoodStoreLocationAsID", SqlDbType.NVarChar).Value = myDrChild.Item("AcGrabFoodStoreLocationAsID").ToString
                                .Add("@AcGrabFoodStoreID", SqlDbType.NVarChar).Value = myDrChild.Item("AcGrabFoodStoreID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = myDrChild.Item("AcLocationID").ToString
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = myDrChild.Item("AcCompanyID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = myDrChild.Item("IsActive").ToString
                                .Add("@GrabStoreTypeID", SqlDbType.NVarChar).Value = myDrChild.Item("GrabStoreTypeID").ToString
                                .Add("@GrabFoodStoreID", SqlDbType.NVarChar).Value = myDrChild.Item("GrabFoodStoreID").ToString
                                .Add("@GrabFoodStoreName", SqlDbType.NVarChar).Value = myDrChild.Item("GrabFoodStoreName").ToString
                                .Add("@GrabFoodTaxPercent", SqlDbType.Decimal).Value = myDrChild.Item("GrabFoodTaxPercent").ToString
                                .Add("@GrabFoodOrderAcceptanceTypeID", SqlDbType.NVarChar).Value = myDrChild.Item("GrabFoodOrderAcceptanceTypeID").ToString
                                .Add("@GrabFoodOrderDeliveredBy", SqlDbType.NVarChar).Value = myDrChild.Item("GrabFoodOrderDeliveredBy").ToString
                                .Add("@GrabFoodOrderDeliveryFee", SqlDbType.Decimal).Value = myDrChild.Item("GrabFoodOrderDeliveryFee").ToString
                                .Add("@POSApiUrl", SqlDbType.NVarChar).Value = myDrChild.Item("POSApiUrl").ToString
                                .Add("@POSApiUserID", SqlDbType.NVarChar).Value = myDrChild.Item("POSApiUserID").ToString
                                .Add("@POSApiUserPassword", SqlDbType.NVarChar).Value = myDrChild.Item("POSApiUserPassword").ToString
                                .Add("@POSApiKey", SqlDbType.NVarChar).Value = myDrChild.Item("POSApiKey").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = myDrChild.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = myDrChild.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDrChild.Item("Stamp"))
                            End With

                            erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd2).Result()
                            If erscChildItem.Count > 0 Then
                                erscMaster.Add(erscChildItem.Text)
                            End If
                        End Using
                    Next
                End Using
            Next

            ' Runs after every store has been applied, and only if no error was recorded so far,
            ' so deletions never follow a partial apply.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Removing non-exists store if any...")
            Application.DoEvents()
            If erscMaster.Count = 0 Then
                ' Lists every store ID now in the local table, including the ones just upserted,
                ' for comparison with the download.
                Dim myCmdStoreID As New SmartSQLClientCommand("Select AcGrabFoodStoreID From AcGrabFoodStore2")
                Dim myMasterList As DataTable = myCmdStoreID.ExecuteDataTable(erscMaster)

                For Each myRowMaster As DataRow In myMasterList.Rows
                    Dim myCmdStore As New SmartCommand("AcGrabFoodStoreID=@AcGrabFoodStoreID#s")
                    myCmdStore.SetParameter("AcGrabFoodStoreID", myRowMaster("AcGrabFoodStoreID").ToString)
                    ' A local store whose ID has no match in the downloaded AcGrabFoodStore2 rows
                    ' is removed. With local stores A, B, C and downloaded A, C, only B is
                    ' deleted; if the download holds no store rows at all, every local store is
                    ' deleted.
                    If myDtMaster.Select(myCmdStore.GenerateScript(False)).Length = 0 Then
                        Dim sbDeleteStore As New StringBuilder()
                        ' Both deletes go in one command with the same ID parameter: the location
                        ' links first, then the store row itself.
                        sbDeleteStore.AppendLine("Delete AcGrabFoodStore2LocationAs Where AcGrabFoodStoreID=@AcGrabFoodStoreID#s")
                        sbDeleteStore.AppendLine("Delete AcGrabFoodStore2 Where AcGrabFoodStoreID=@AcGrabFoodStoreID#s")

                        Dim myCmdDeleteAll As New SmartSQLClientCommand(sbDeleteStore.ToString)
                        myCmdDeleteAll.SetParameter("AcGrabFoodStoreID", myRowMaster("AcGrabFoodStoreID").ToString)
                        myCmdDeleteAll.ExecuteNonQueryCommand(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces four local master tables from myDs: AcGrabFoodCategory, AcGrabFoodItem,
    ''' AcGrabFoodModifierGroup and AcGrabFoodModifierItem, in that order. For each, the whole local
    ''' table is emptied, then every downloaded row is written through its add-or-update procedure.
    ''' The error check happens once at the start, so an error inside one table does not stop the
    ''' next table's delete and reload.
    ''' </summary>
    Private Sub GrabFoodMasterDownload(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myAcCompanyID As String = SmartSQLClient.Instance().GetPOSCounterCompanyUpload

        Dim myPOSAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        ' Skipped entirely when the store step recorded an error, which also covers a failed
        ' download where myDs has no named tables.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting Grab Food master setup data...")
            Application.DoEvents()

            Dim myDtCat As DataTable = myDs.Tables("AcGrabFoodCategory")
            Dim cmd As New SqlCommand
            cmd.CommandType = CommandType.Text
            ' Empties the local category table first, so categories dropped on the server do not
            ' survive; if the download holds no categories the table ends empty.
            cmd.CommandText = "DELETE FROM AcGrabFoodCategory"
            cmd.CommandTimeout = 120

            Using mycmd As SqlCommand = cmd
                Dim erscDelete As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                If erscDelete.Count > 0 Then
                    erscMaster.Add(erscDelete.Text)
                End If
            End Using

            Dim myLoop As Integer = 0
            Dim myLoopMax As Integer = myDtCat.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myLoopMax)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Category setup data...")
            Application.DoEvents()

            ' Rows are written one at a time; a failing row adds to erscMaster and the loop
            ' continues with the next row.
            For Each myDR As DataRow In myDtCat.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myLoop += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Category setup data [{myLoop.ToString}/{myLoopMax.ToString}]...")
                Application.DoEvents()

                Dim mySQLCmd As New SqlCommand
                mySQLCmd.CommandType = CommandType.StoredProcedure
                mySQLCmd.CommandText = "pfSyncAcGrabFoodCategoryAddNewUpdateExists"
                mySQLCmd.CommandTimeout = 120

                Using mycmd As SqlCommand = mySQLCmd
                    mycmd.Parameters.Add("@AcGrabFoodCategoryID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodCategoryID").ToString
                    mycmd.Parameters.Add("@AcGrabFoodCategoryName", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodCategoryName").ToString
                    mycmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myDR.Item("AcCompanyID").ToString
                    mycmd.Parameters.Add("@DocumentRemark", SqlDbType.NVarChar).Value = myDR.Item("DocumentRemark").ToString
                    mycmd.Parameters.Add("@ExtraRemark1", SqlDbType.NVarChar).Value = myDR.Item("ExtraRemark1").ToString
                    mycmd.Parameters.Add("@ExtraRemark2", SqlDbType.NVarChar).Value = myDR.Item("ExtraRemark2").ToString
                    mycmd.Parameters.Add("@ExtraRemark3", SqlDbType.NVarChar).Value = myDR.Item("ExtraRemark3").ToString
                    mycmd.Parameters.Add("@ExtraRemark4", SqlDbType.NVarChar).Value = myDR.Item("ExtraRemark4").ToString
                    mycmd.Parameters.Add("@DocumentLongRemark", SqlDbType.NVarChar).Value = myDR.Item("DocumentLongRemark").ToString
                    mycmd.Parameters.Add("@DocumentNote", SqlDbType.NVarChar).Value = myDR.Item("DocumentNote").ToString
                    mycmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myDR.Item("CreateBy").ToString
                    mycmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("CreateDate"))
                    mycmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myDR.Item("EditBy").ToString
                    mycmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("EditDate"))
                    mycmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("Stamp"))

                    Dim erscChildItem As New SmartAccErrMsgList
                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                    If erscChildItem.Count > 0 Then
                        erscMaster.Add(erscChildItem.Text)
                    End If
                End Using
            Next

            Dim myDtItem As DataTable = myDs.Tables("AcGrabFoodItem")
            Dim cmd2 As New SqlCommand
            cmd2.CommandType = CommandType.Text
            ' Same delete-then-reload pattern for items; the counters are reset so the label
            ' restarts at [1/n] for this table.
            cmd2.CommandText = "DELETE FROM AcGrabFoodItem"
            cmd2.CommandTimeout = 120

            Using mycmd As SqlCommand = cmd2
                Dim erscDelete As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                If erscDelete.Count > 0 Then
                    erscMaster.Add(erscDelete.Text)
                End If
            End Using

            myLoop = 0
            myLoopMax = myDtItem.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myLoopMax)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Item setup data...")
            Application.DoEvents()

            For Each myDR As DataRow In myDtItem.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myLoop += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Item setup data [{myLoop.ToString}/{myLoopMax.ToString}]...")
                Application.DoEvents()

                Dim mySQLCmd As New SqlCommand
                mySQLCmd.CommandType = CommandType.StoredProcedure
                mySQLCmd.CommandText = "pfSyncAcGrabFoodItemAddNewUpdateExists"
                mySQLCmd.CommandTimeout = 120

                Using mycmd As SqlCommand = mySQLCmd
                    mycmd.Parameters.Add("@AcGrabFoodItemID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodItemID").ToString
                    mycmd.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = myDR.Item("AcStockID").ToString
                    mycmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = myDR.Item("AcStockUOMID").ToString
                    mycmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myDR.Item("AcCompanyID").ToString
                    ' GrabFoodItemPrice is converted to Decimal; a missing or non-numeric value
                    ' throws, and no Try surrounds this loop.
                    mycmd.Parameters.Add("@GrabFoodItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(myDR.Item("GrabFoodItemPrice"))
                    mycmd.Parameters.Add("@IsSpecialTypeItem", SqlDbType.NVarChar).Value = myDR.Item("IsSpecialTypeItem").ToString
                    mycmd.Parameters.Add("@MenuItemName", SqlDbType.NVarChar).Value = myDR.Item("MenuItemName").ToString
                    mycmd.Parameters.Add("@MenuItemDescription", SqlDbType.NVarChar).Value = myDR.Item("MenuItemDescription").ToString
                    mycmd.Parameters.Add("@MenuItemImageUrl", SqlDbType.NVarChar).Value = myDR.Item("MenuItemImageUrl").ToString
                    mycmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myDR.Item("CreateBy").ToString
                    mycmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("CreateDate"))
                    mycmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myDR.Item("EditBy").ToString
                    mycmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("EditDate"))
                    mycmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("Stamp"))

                    Dim erscChildItem As New SmartAccErrMsgList
                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                    If erscChildItem.Count > 0 Then
                        erscMaster.Add(erscChildItem.Text)
                    End If
                End Using
            Next

            Application.DoEvents()

            Dim myDtModiferGroup As DataTable = myDs.Tables("AcGrabFoodModifierGroup")
            Dim cmd3 As New SqlCommand
            cmd3.CommandType = CommandType.Text
            ' Modifier groups are reloaded before modifier items, whose rows carry an
            ' AcGrabFoodModifierGroupID.
            cmd3.CommandText = "DELETE FROM AcGrabFoodModifierGroup"
            cmd3.CommandTimeout = 120

            Using mycmd As SqlCommand = cmd3
                Dim erscDelete As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                If erscDelete.Count > 0 Then
                    erscMaster.Add(erscDelete.Text)
                End If
            End Using

            myLoop = 0
            myLoopMax = myDtModiferGroup.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myLoopMax)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Modifier Group setup data...")
            Application.DoEvents()

            For Each myDR As DataRow In myDtModiferGroup.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myLoop += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Modifier Group setup data [{myLoop.ToString}/{myLoopMax.ToString}]...")
                Application.DoEvents()

                Dim mySQLCmd As New SqlCommand
                mySQLCmd.CommandType = CommandType.StoredProcedure
                mySQLCmd.CommandText = "pfSyncAcGrabFoodModifierGroupAddNewUpdateExists"
                mySQLCmd.CommandTimeout = 120

                Using mycmd As SqlCommand = mySQLCmd
                    mycmd.Parameters.Add("@AcGrabFoodModifierGroupID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodModifierGroupID").ToString
                    mycmd.Parameters.Add("@AcGrabFoodModifierGroupName", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodModifierGroupName").ToString
                    mycmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myDR.Item("AcCompanyID").ToString
                    ' MinSelection and MaxSelection are passed as integers exactly as downloaded;
                    ' both must hold a value for Convert.ToInt32.
                    mycmd.Parameters.Add("@MinSelection", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("MinSelection"))
                    mycmd.Parameters.Add("@MaxSelection", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("MaxSelection"))
                    mycmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myDR.Item("IsActive").ToString
                    mycmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myDR.Item("CreateBy").ToString
                    mycmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("CreateDate"))
                    mycmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myDR.Item("EditBy").ToString
                    mycmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("EditDate"))
                    mycmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("Stamp"))

                    Dim erscChildItem As New SmartAccErrMsgList
                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                    If erscChildItem.Count > 0 Then
                        erscMaster.Add(erscChildItem.Text)
                    End If
                End Using
            Next

            Application.DoEvents()

            Dim myDtModiferItem As DataTable = myDs.Tables("AcGrabFoodModifierItem")
            Dim cmd4 As New SqlCommand
            cmd4.CommandType = CommandType.Text
            ' Last of the four tables reloaded in this step, again emptied before the downloaded
            ' rows are written.
            cmd4.CommandText = "DELETE FROM AcGrabFoodModifierItem"
            cmd4.CommandTimeout = 120

            Using mycmd As SqlCommand = cmd4
                Dim erscDelete As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                If erscDelete.Count > 0 Then
                    erscMaster.Add(erscDelete.Text)
                End If
            End Using

            myLoop = 0
            myLoopMax = myDtModiferItem.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myLoopMax)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Modifier Group Item setup data...")
            Application.DoEvents()

            For Each myDR As DataRow In myDtModiferItem.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myLoop += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Modifier Group Item setup data [{myLoop.ToString}/{myLoopMax.ToString}]...")
                Application.DoEvents()

                Dim mySQLCmd As New SqlCommand
                mySQLCmd.CommandType = CommandType.StoredProcedure
                mySQLCmd.CommandText = "pfSyncAcGrabFoodModifierItemAddNewUpdateExists"
                mySQLCmd.CommandTimeout = 120

                Using mycmd As SqlCommand = mySQLCmd
                    mycmd.Parameters.Add("@AcGrabFoodModifierItemID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodModifierItemID").ToString
                    mycmd.Parameters.Add("@AcGrabFoodModifierItemName", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodModifierItemName").ToString
                    ' Links each modifier item to its group by ID; the group table was reloaded
                    ' just before this loop.
                    mycmd.Parameters.Add("@AcGrabFoodModifierGroupID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodModifierGroupID").ToString
                    mycmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myDR.Item("AcCompanyID").ToString
                    mycmd.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = myDR.Item("AcStockID").ToString
                    mycmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = myDR.Item("AcStockUOMID").ToString
                    mycmd.Parameters.Add("@AcStockBarcode", SqlDbType.NVarChar).Value = myDR.Item("AcStockBarcode").ToString
                    mycmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myDR.Item("IsActive").ToString
                    mycmd.Parameters.Add("@ModifierItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(myDR.Item("ModifierItemPrice"))
                    mycmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myDR.Item("CreateBy").ToString
                    mycmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("CreateDate"))
                    mycmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myDR.Item("EditBy").ToString
                    mycmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("EditDate"))
                    mycmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("Stamp"))

                    Dim erscChildItem As New SmartAccErrMsgList
                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                    If erscChildItem.Count > 0 Then
                        erscMaster.Add(erscChildItem.Text)
                    End If
                End Using
            Next

            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Applies selling-time plans from myDs by walking a nested hierarchy: each plan, then its
    ''' location links and schedules; each schedule's day rows and category links; each category
    ''' link's item links; each item link's modifier-group links. Location links are deleted and
    ''' re-added per plan, and each schedule is cleared with
    ''' pfDeleteAcGrabFoodSellingTimePlanSchMAll before being rebuilt. Local schedules and plans
    ''' missing from the download are then deleted, but only while erscMaster is empty.
    ''' </summary>
    Private Sub GrabFoodSellingTimeByBatch(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myAcCompanyID As String = SmartSQLClient.Instance().GetPOSCounterCompanyUpload

        Dim myPOSAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        ' Skipped when an earlier step recorded an error, so plans are never applied on top of a
        ' failed download.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting Grab Food Selling Time Plan data...")
            Application.DoEvents()

            ' Plan headers drive the outer loop. Every child table is reached only by filtering on
            ' IDs taken from the current parent row, so child rows whose parent is not in the
            ' download are never applied.
            Dim myDtMaster = myDs.Tables("AcGrabFoodSellingTimePlanM")

            Dim myLoop As Integer = 0
            Dim myLoopMax As Integer = myDtMaster.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myLoopMax)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Selling Time Plan data...")
            Application.DoEvents()

            ' Progress here counts plan headers only; the nested schedules, day rows and links
            ' under a plan do not move the bar.
            For Each myDR As DataRow In myDtMaster.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myLoop += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying Grab Food Selling Time Plan data [{myLoop.ToString}/{myLoopMax.ToString}]...")
                Application.DoEvents()

                Dim mySQLCmd As New SqlCommand
                mySQLCmd.CommandType = CommandType.StoredProcedure
                mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanMAddNewUpdateExists"
                mySQLCmd.CommandTimeout = 120

                ' PlanStartPeriod and PlanEndPeriod go through Convert.ToDateTime, so both must
                ' hold a value for the plan to be written.
                Using mycmd As SqlCommand = mySQLCmd
                    mycmd.Parameters.Add("@AcGrabFoodSellingTimePlanMID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodSellingTimePlanMID").ToString
                    mycmd.Parameters.Add("@AcGrabFoodSellingTimePlanMDesc", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodSellingTimePlanMDesc").ToString
                    mycmd.Parameters.Add("@AcGrabFoodStoreID", SqlDbType.NVarChar).Value = myDR.Item("AcGrabFoodStoreID").ToString
                    mycmd.Parameters.Add("@PlanStartPeriod", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("PlanStartPeriod"))
                    mycmd.Parameters.Add("@PlanEndPeriod", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("PlanEndPeriod"))
                    mycmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myDR.Item("IsActive").ToString
                    mycmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myDR.Item("CreateBy").ToString
                    mycmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("CreateDate"))
                    mycmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myDR.Item("EditBy").ToString
                    mycmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDR.Item("EditDate"))
                    mycmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDR.Item("Stamp"))

                    Dim erscChildItem As New SmartAccErrMsgList
                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd).Result()
                    If erscChildItem.Count > 0 Then
                        erscMaster.Add(erscChildItem.Text)
                    End If

                    Dim mySellingTimeMID As String = myDR.Item("AcGrabFoodSellingTimePlanMID").ToString()
                    ' This filter on AcGrabFoodSellingTimePlanMID is reused for both the
                    ' plan-location table and the schedule table, since both carry that column.
                    Dim cmdPlanLocation As New SmartCommand("AcGrabFoodSellingTimePlanMID = @AcGrabFoodSellingTimePlanMID#s")
                    cmdPlanLocation.SetParameter("AcGrabFoodSellingTimePlanMID", mySellingTimeMID)

                    Dim myDt1 As DataTable = myDs.Tables("AcGrabFoodSellingTimePlanLocation")

                    Dim mySQLCmd1 As New SqlCommand
                    mySQLCmd1.CommandType = CommandType.Text
                    ' Deletes all local location links of this plan before the downloaded ones are
                    ' re-added, so links dropped on the server vanish; the plan ID comes from the
                    ' plan row, not from the child rows.
                    mySQLCmd1.CommandText = "DELETE AcGrabFoodSellingTimePlanLocation WHERE AcGrabFoodSellingTimePlanMID = @AcGrabFoodSellingTimePlanMID"
                    mySQLCmd1.CommandTimeout = 120

                    Using mycmd1 As SqlCommand = mySQLCmd1
                        mycmd1.Parameters.Add("@AcGrabFoodSellingTimePlanMID", SqlDbType.NVarChar).Value = mySellingTimeMID

                        erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd1).Result()
                        If erscChildItem.Count > 0 Then
                            erscMaster.Add(erscChildItem.Text)
                        End If
                    End Using

                    ' Re-adds each downloaded location link of the plan; a plan with no links in
                    ' the download ends with none locally.
                    For Each myDrChild1 As DataRow In myDt1.Select(cmdPlanLocation.GenerateScript(False))
                        mySQLCmd = New SqlCommand
                        mySQLCmd.CommandType = CommandType.StoredProcedure
                        mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanLocationAddNewUpdateExists"
                        mySQLCmd.CommandTimeout = 120

                        Using mycmd2 As SqlCommand = mySQLCmd
                            With mycmd2.Parameters
                                .Add("@AcGrabFoodSellingTimePlanLocationID", SqlDbType.NVarChar).Value = myDrChild1.Item("AcGrabFoodSellingTimePlanLocationID").ToString
                                .Add("@AcGrabFoodSellingTimePlanMID", SqlDbType.NVarChar).Value = myDrChild1.Item("AcGrabFoodSellingTimePlanMID").ToString
                                .Add("@AcGrabFoodStoreLocationAsID", SqlDbType.NVarChar).Value = myDrChild1.Item("AcGrabFoodStoreLocationAsID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = myDrChild1.Item("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = myDrChild1.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild1.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = myDrChild1.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild1.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDrChild1.Item("Stamp"))
                            End With

                            erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd2).Result()
                            If erscChildItem.Count > 0 Then
                                erscMaster.Add(erscChildItem.Text)
                            End If
                        End Using
                    Next

                    Dim myDt2 As DataTable = myDs.Tables("AcGrabFoodSellingTimePlanSchM")
                    ' Schedules belonging to this plan, selected with the same plan-ID filter used
                    ' for the location links.
                    For Each myDrChild2 As DataRow In myDt2.Select(cmdPlanLocation.GenerateScript(False))
                        mySQLCmd = New SqlCommand
                        mySQLCmd.CommandType = CommandType.StoredProcedure
                        mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanSchMAddNewUpdateExists"
                        mySQLCmd.CommandTimeout = 120

                        Using mycmd21 As SqlCommand = mySQLCmd
                            With mycmd21.Parameters
                                .Add("@AcGrabFoodSellingTimePlanSchMID", SqlDbType.NVarChar).Value = myDrChild2.Item("AcGrabFoodSellingTimePlanSchMID").ToString
                                .Add("@AcGrabFoodSellingTimePlanSchMDesc", SqlDbType.NVarChar).Value = myDrChild2.Item("AcGrabFoodSellingTimePlanSchMDesc").ToString
                                .Add("@AcGrabFoodSellingTimePlanMID", SqlDbType.NVarChar).Value = myDrChild2.Item("AcGrabFoodSellingTimePlanMID").ToString
                                .Add("@EffectiveFrom", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild2.Item("EffectiveFrom"))
                                .Add("@InvalidFrom", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild2.Item("InvalidFrom"))
                                .Add("@IsAllDayEvent", SqlDbType.NVarChar).Value = myDrChild2.Item("IsAllDayEvent").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = myDrChild2.Item("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = myDrChild2.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild2.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = myDrChild2.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild2.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDrChild2.Item("Stamp"))
                            End With

                            ' Captured once because it keys the delete-all call, the day-row
                            ' filter and the category-link filter below.
                            Dim myAcGrabFoodSellingTimePlanSchMID As String = myDrChild2.Item("AcGrabFoodSellingTimePlanSchMID").ToString()

                            ' pfDeleteAcGrabFoodSellingTimePlanSchMAll runs before the schedule
                            ' header upsert and before the day rows and category links below
                            ' are added again. Anything this procedure removes for the
                            ' schedule is rebuilt from the downloaded rows in this same pass.
                            ' Moving this call after those loops would delete the rows just
                            ' written.
                            Dim mySQLCmdSchMDelAll As New SqlCommand
                            mySQLCmdSchMDelAll.CommandType = CommandType.StoredProcedure
                            mySQLCmdSchMDelAll.CommandText = "pfDeleteAcGrabFoodSellingTimePlanSchMAll"
                            mySQLCmdSchMDelAll.CommandTimeout = 120

                            Using mycmdSchMDelAll As SqlCommand = mySQLCmdSchMDelAll
                                mycmdSchMDelAll.Parameters.Add("@AcGrabFoodSellingTimePlanSchMID", SqlDbType.NVarChar).Value = myAcGrabFoodSellingTimePlanSchMID

                                erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmdSchMDelAll).Result()
                                If erscChildItem.Count > 0 Then
                                    erscMaster.Add(erscChildItem.Text)
                                End If
                            End Using

                            ' The header upsert follows the delete-all call; errors from either
                            ' are collected and the rebuild of this schedule carries on.
                            erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd21).Result()
                            If erscChildItem.Count > 0 Then
                                erscMaster.Add(erscChildItem.Text)
                            End If

                            ' Filter on the schedule ID, used for both the day rows and the
                            ' category links, since both tables hold
                            ' AcGrabFoodSellingTimePlanSchMID.
                            Dim cmdPlanSchD As New SmartCommand("AcGrabFoodSellingTimePlanSchMID = @AcGrabFoodSellingTimePlanSchMID#s")
                            cmdPlanSchD.SetParameter("AcGrabFoodSellingTimePlanSchMID", myAcGrabFoodSellingTimePlanSchMID)

                            Dim myDt3 As DataTable = myDs.Tables("AcGrabFoodSellingTimePlanSchD")
                            ' Writes each day row of the schedule; StartTime and EndTime go
                            ' through Convert.ToDateTime, so both must hold a value.
                            For Each myDr3 As DataRow In myDt3.Select(cmdPlanSchD.GenerateScript(False))
                                mySQLCmd = New SqlCommand
                                mySQLCmd.CommandType = CommandType.StoredProcedure
                                mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanSchDAddNewUpdateExists"
                                mySQLCmd.CommandTimeout = 120

                                Using mycmd3 As SqlCommand = mySQLCmd
                                    With mycmd3.Parameters
                                        .Add("@AcGrabFoodSellingTimePlanSchDID", SqlDbType.NVarChar).Value = myDr3.Item("AcGrabFoodSellingTimePlanSchDID").ToString
                                        .Add("@AcGrabFoodSellingTimePlanSchMID", SqlDbType.NVarChar).Value = myDr3.Item("AcGrabFoodSellingTimePlanSchMID").ToString
                                        .Add("@ScheduleDayCode", SqlDbType.NVarChar).Value = myDr3.Item("ScheduleDayCode").ToString
                                        .Add("@openPeriodType", SqlDbType.NVarChar).Value = myDr3.Item("openPeriodType").ToString
                                        .Add("@StartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(myDr3.Item("StartTime"))
                                        .Add("@EndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(myDr3.Item("EndTime"))
                                        .Add("@IsActive", SqlDbType.NVarChar).Value = myDr3.Item("IsActive").ToString
                                        .Add("@CreateBy", SqlDbType.NVarChar).Value = myDr3.Item("CreateBy").ToString
                                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDr3.Item("CreateDate"))
                                        .Add("@EditBy", SqlDbType.NVarChar).Value = myDr3.Item("EditBy").ToString
                                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDr3.Item("EditDate"))
                                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDr3.Item("Stamp"))
                                    End With

                                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd3).Result()
                                    If erscChildItem.Count > 0 Then
                                        erscMaster.Add(erscChildItem.Text)
                                    End If
                                End Using
                            Next

                            Dim myDt4 As DataTable = myDs.Tables("AcGrabFoodSellingTimePlanCategoryAs")
                            ' Category links of this schedule. Each link is upserted and its own
                            ' item links are applied before the next link, so the walk is depth
                            ' first.
                            For Each myDrChild4 As DataRow In myDt4.Select(cmdPlanSchD.GenerateScript(False))
                                mySQLCmd = New SqlCommand
                                mySQLCmd.CommandType = CommandType.StoredProcedure
                                mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanCategoryAsAddNewUpdateExists"
                                mySQLCmd.CommandTimeout = 120

                                Using mycmd22 As SqlCommand = mySQLCmd
                                    With mycmd22.Parameters
                                        .Add("@AcGrabFoodSellingTimePlanCategoryAsID", SqlDbType.NVarChar).Value = myDrChild4.Item("AcGrabFoodSellingTimePlanCategoryAsID").ToString
                                        .Add("@AcGrabFoodSellingTimePlanSchMID", SqlDbType.NVarChar).Value = myDrChild4.Item("AcGrabFoodSellingTimePlanSchMID").ToString
                                        .Add("@AcGrabFoodCategoryID", SqlDbType.NVarChar).Value = myDrChild4.Item("AcGrabFoodCategoryID").ToString
                                        .Add("@IsActive", SqlDbType.NVarChar).Value = myDrChild4.Item("IsActive").ToString
                                        .Add("@CreateBy", SqlDbType.NVarChar).Value = myDrChild4.Item("CreateBy").ToString
                                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild4.Item("CreateDate"))
                                        .Add("@EditBy", SqlDbType.NVarChar).Value = myDrChild4.Item("EditBy").ToString
                                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild4.Item("EditDate"))
                                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDrChild4.Item("Stamp"))
                                    End With

                                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd22).Result()
                                    If erscChildItem.Count > 0 Then
                                        erscMaster.Add(erscChildItem.Text)
                                    End If

                                    Dim myAcGrabFoodSellingTimePlanCategoryAsID As String = myDrChild4.Item("AcGrabFoodSellingTimePlanCategoryAsID").ToString()

                                    ' Filter on the category link ID that selects its rows from
                                    ' AcGrabFoodSellingTimePlanCategoryItemAs.
                                    Dim cmdPlanItem As New SmartCommand("AcGrabFoodSellingTimePlanCategoryAsID = @AcGrabFoodSellingTimePlanCategoryAsID#s")
                                    cmdPlanItem.SetParameter("AcGrabFoodSellingTimePlanCategoryAsID", myAcGrabFoodSellingTimePlanCategoryAsID)

                                    Dim myDt5 As DataTable = myDs.Tables("AcGrabFoodSellingTimePlanCategoryItemAs")
                                    For Each myDrChild5 As DataRow In myDt5.Select(cmdPlanItem.GenerateScript(False))
                                        mySQLCmd = New SqlCommand
                                        mySQLCmd.CommandType = CommandType.StoredProcedure
                                        mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanCategoryItemAsAddNewUpdateExists"
                                        mySQLCmd.CommandTimeout = 120

                                        Using mycmd23 As SqlCommand = mySQLCmd
                                            With mycmd23.Parameters
                                                .Add("@AcGrabFoodSellingTimePlanCategoryItemAsID", SqlDbType.NVarChar).Value = myDrChild5.Item("AcGrabFoodSellingTimePlanCategoryItemAsID").ToString
                                                .Add("@AcGrabFoodSellingTimePlanCategoryAsID", SqlDbType.NVarChar).Value = myDrChild5.Item("AcGrabFoodSellingTimePlanCategoryAsID").ToString
                                                .Add("@AcGrabFoodItemID", SqlDbType.NVarChar).Value = myDrChild5.Item("AcGrabFoodItemID").ToString
                                                ' ItemPrice is converted to Decimal; a missing value
                                                ' throws, and no Try surrounds this loop.
                                                .Add("@ItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(myDrChild5.Item("ItemPrice"))
                                                .Add("@IsTaxable", SqlDbType.NVarChar).Value = myDrChild5.Item("IsTaxable").ToString
                                                .Add("@IsActive", SqlDbType.NVarChar).Value = myDrChild5.Item("IsActive").ToString
                                                .Add("@CreateBy", SqlDbType.NVarChar).Value = myDrChild5.Item("CreateBy").ToString
                                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild5.Item("CreateDate"))
                                                .Add("@EditBy", SqlDbType.NVarChar).Value = myDrChild5.Item("EditBy").ToString
                                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDrChild5.Item("EditDate"))
                                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDrChild5.Item("Stamp"))
                                            End With

                                            erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd23).Result()
                                            If erscChildItem.Count > 0 Then
                                                erscMaster.Add(erscChildItem.Text)
                                            End If

                                            Dim myAcGrabFoodSellingTimePlanCategoryItemAsID As String = myDrChild5.Item("AcGrabFoodSellingTimePlanCategoryItemAsID").ToString()

                                            ' Filter on the item link ID that selects that item's
                                            ' modifier-group rows, the deepest level of the walk.
                                            Dim cmdItemsModifierGroupAs As New SmartCommand("AcGrabFoodSellingTimePlanCategoryItemAsID = @AcGrabFoodSellingTimePlanCategoryItemAsID#s")
                                            cmdItemsModifierGroupAs.SetParameter("AcGrabFoodSellingTimePlanCategoryItemAsID", myAcGrabFoodSellingTimePlanCategoryItemAsID)

                                            Dim myDt6 As DataTable = myDs.Tables("AcGrabFoodSellingTimePlanCategoryItemModiferGroupAs")
                                            For Each myDr6 As DataRow In myDt6.Select(cmdItemsModifierGroupAs.GenerateScript(False))
                                                mySQLCmd = New SqlCommand
                                                mySQLCmd.CommandType = CommandType.StoredProcedure
                                                mySQLCmd.CommandText = "pfSyncAcGrabFoodSellingTimePlanCategoryItemModiferGroupAsAddNewUpdateExists"
                                                mySQLCmd.CommandTimeout = 120

                                                Using mycmd4 As SqlCommand = mySQLCmd
                                                    With mycmd4.Parameters
                                                        .Add("@AcGrabFoodSellingTimePlanCategoryItemModiferGroupAsID", SqlDbType.NVarChar).Value = myDr6.Item("AcGrabFoodSellingTimePlanCategoryItemModiferGroupAsID").ToString
                                                        .Add("@AcGrabFoodSellingTimePlanCategoryItemAsID", SqlDbType.NVarChar).Value = myDr6.Item("AcGrabFoodSellingTimePlanCategoryItemAsID").ToString
                                                        .Add("@AcGrabFoodModifierGroupID", SqlDbType.NVarChar).Value = myDr6.Item("AcGrabFoodModifierGroupID").ToString
                                                        ' ModiferPrice is converted to Decimal in the same
                                                        ' way as the item price above.
                                                        .Add("@ModiferPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(myDr6.Item("ModiferPrice"))
                                                        .Add("@IsActive", SqlDbType.NVarChar).Value = myDr6.Item("IsActive").ToString
                                                        .Add("@CreateBy", SqlDbType.NVarChar).Value = myDr6.Item("CreateBy").ToString
                                                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDr6.Item("CreateDate"))
                                                        .Add("@EditBy", SqlDbType.NVarChar).Value = myDr6.Item("EditBy").ToString
                                                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myDr6.Item("EditDate"))
                                                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myDr6.Item("Stamp"))
                                                    End With

                                                    erscChildItem = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmd4).Result()
                                                    If erscChildItem.Count > 0 Then
                                                        erscMaster.Add(erscChildItem.Text)
                                                    End If
                                                End Using
                                            Next
                                        End Using
                                    Next
                                End Using
                            Next
                        End Using
                    Next

                    ' Schedule cleanup sits inside the plan loop, so it runs once after each plan,
                    ' and only while no error has been recorded. It lists every local schedule ID
                    ' across all plans.
                    If erscMaster.Count = 0 Then
                        Dim myCmdSchMID As New SmartSQLClientCommand("Select AcGrabFoodSellingTimePlanSchMID From AcGrabFoodSellingTimePlanSchM")
                        Dim myMasterList As DataTable = myCmdSchMID.ExecuteDataTable(erscMaster)

                        For Each myRowMaster As DataRow In myMasterList.Rows
                            Dim myCmdSchM As New SmartCommand("AcGrabFoodSellingTimePlanSchMID=@AcGrabFoodSellingTimePlanSchMID#s")
                            myCmdSchM.SetParameter("AcGrabFoodSellingTimePlanSchMID", myRowMaster("AcGrabFoodSellingTimePlanSchMID").ToString)
                            ' The check is against the whole downloaded schedule table, not just
                            ' the current plan's rows, so a schedule is removed only if no
                            ' downloaded plan has it. With local S1, S2, S3 and downloaded S1, S3,
                            ' S2 is removed on the first plan pass and later passes find nothing
                            ' more.
                            If myDt2.Select(myCmdSchM.GenerateScript(False)).Length = 0 Then
                                Dim mySQLCmdSchMDelAll As New SqlCommand
                                mySQLCmdSchMDelAll.CommandType = CommandType.StoredProcedure
                                mySQLCmdSchMDelAll.CommandText = "pfDeleteAcGrabFoodSellingTimePlanSchMAll"
                                mySQLCmdSchMDelAll.CommandTimeout = 120

                                Using mycmdSchMDelAll As SqlCommand = mySQLCmdSchMDelAll
                                    mycmdSchMDelAll.Parameters.Add("@AcGrabFoodSellingTimePlanSchMID", SqlDbType.NVarChar).Value = myRowMaster("AcGrabFoodSellingTimePlanSchMID").ToString

                                    Dim erscDelete As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmdSchMDelAll).Result()
                                    If erscDelete.Count > 0 Then
                                        erscMaster.Add(erscDelete.Text)
                                    End If
                                End Using
                            End If
                        Next
                    End If
                End Using
            Next

            ' Plan cleanup runs once after all plans are applied, and only if no error occurred
            ' during the whole selling-time step.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Removing non-exists plan if any...")
            Application.DoEvents()
            If erscMaster.Count = 0 Then
                Dim myCmdAcGrabFoodSellingTimePlanMID As New SmartSQLClientCommand("Select AcGrabFoodSellingTimePlanMID From AcGrabFoodSellingTimePlanM")
                Dim myMasterList As DataTable = myCmdAcGrabFoodSellingTimePlanMID.ExecuteDataTable(erscMaster)

                For Each myRowMaster As DataRow In myMasterList.Rows
                    Dim myCmdAcGrabFoodSellingTimePlanM As New SmartCommand("AcGrabFoodSellingTimePlanMID=@AcGrabFoodSellingTimePlanMID#s")
                    myCmdAcGrabFoodSellingTimePlanM.SetParameter("AcGrabFoodSellingTimePlanMID", myRowMaster("AcGrabFoodSellingTimePlanMID").ToString)

                    ' A local plan whose ID is absent from the downloaded
                    ' AcGrabFoodSellingTimePlanM rows is removed through
                    ' pfDeleteAcGrabFoodSellingTimePlanAll, keyed by the plan ID alone. If the
                    ' download holds no plans, every local plan is removed.
                    If myDtMaster.Select(myCmdAcGrabFoodSellingTimePlanM.GenerateScript(False)).Length = 0 Then
                        Dim mySQLCmdPlanDelAll As New SqlCommand
                        mySQLCmdPlanDelAll.CommandType = CommandType.StoredProcedure
                        mySQLCmdPlanDelAll.CommandText = "pfDeleteAcGrabFoodSellingTimePlanAll"
                        mySQLCmdPlanDelAll.CommandTimeout = 120

                        Using mycmdProcess As SqlCommand = mySQLCmdPlanDelAll
                            mycmdProcess.Parameters.Add("@AcGrabFoodSellingTimePlanMID", SqlDbType.NVarChar).Value = myRowMaster("AcGrabFoodSellingTimePlanMID").ToString

                            Dim erscDelete As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(mycmdProcess).Result()
                            If erscDelete.Count > 0 Then
                                erscMaster.Add(erscDelete.Text)
                            End If
                        End Using
                    End If
                Next
            End If
        End If
    End Sub
End Class
