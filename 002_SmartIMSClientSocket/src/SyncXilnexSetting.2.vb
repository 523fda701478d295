' Downloads the Xilnex store, location mapping, outlet, payment method and payment method mapping
' settings from the server and mirrors them into the local database. SynchronizeData first checks
' that the XilnexSetting task is enabled for this client and that the installed builds are new
' enough, then calls the Do methods in a fixed order. DoAcXilnexStore fetches one DataSet holding
' all five tables and hands it back through the ByRef myDs, so each later method reads its table
' from that same DataSet and must run after it. Each Do method upserts every downloaded row
' through a stored procedure, then deletes local rows whose key is no longer in the download. The
' shared error list works as a stop signal: once it holds any message, the remaining steps and
' their delete passes are skipped.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' One instance drives one settings download; the only state kept between calls is the flag set in
''' the constructor, and everything else is passed between the methods as parameters.
''' </summary>
Public Class SyncXilnexSetting
    Inherits SmartSync

    ''' <summary>
    ''' Records whether a full fresh download was requested; the methods in this class do not read
    ''' this flag themselves.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point. Progress is shown through the DevExpress progress bar and label, and failures
    ''' are appended to eRscMaster, so the caller checks that list afterwards. The list is ByRef and
    ''' is not cleared here, so any error already in it on entry leaves the enabled flag False and
    ''' every download step is skipped.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start and end entries use the same label, built from the task name and
        ' SyncProcessBatchID, so both entries of one run can be matched in the log.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Xilnex Setting Download", SyncProcessBatchID), "", "")

        ' The value from GetPOSCounterUpload is passed as the location ID, both here and in the
        ' fetch methods below.
        Dim myStrSQL As String = SmartSQLClient.Instance.GetPOSCounterUpload
        Dim myDS As New DataSet("MyDataSet")

        ' Asks the server for this client socket's checkpoint record of the XilnexSetting task;
        ' the @Name#s placeholders are filled by the SetParameter calls that follow.
        Dim myCmd As New SmartCommand("EXEC pfSyncAcClientSocketSyncCheckPointSelect @AcLocationID#s, @AcClientSocketID#s, @AcClientSocketSyncID#s, @CheckPointTaskID#s")
        myCmd.SetParameter("AcLocationID", myStrSQL)
        myCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        myCmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
        myCmd.SetParameter("CheckPointTaskID", "XilnexSetting")

        Dim myDT As DataTable = myCmd.ExecuteDataTable(eRscMaster)

        Dim myFlagResult As Boolean = False

        ' The first row is read only when the query added no error; otherwise the flag stays False
        ' and the run goes straight to the end log entry.
        If eRscMaster.Count = 0 Then
            ' The comparison is case-sensitive and exact, so only "Y" enables the sync; values
            ' such as "y" or "N" leave it disabled.
            myFlagResult = myDT.Rows(0)("IsSyncEnabled").ToString.Equals("Y")
        End If

        If myFlagResult Then

            ' DoEvents pumps pending window messages so the label and bar can repaint while this
            ' method keeps the thread busy; the same pairing is repeated after every status change
            ' below.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            Windows.Forms.Application.DoEvents()

            Dim bIsValidBuildVersion As Boolean = False

            ' Both installed versions are compared with fixed minimums as strings, not as numbers.
            ' For example "2021.3 Build 0170" passes against "2021.3 Build 0161" because the text
            ' "017" sorts after "016" at the first differing position.
            If (SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0161") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0142") Then
                bIsValidBuildVersion = True
            End If

            ' When either version is below its minimum, nothing is downloaded and no error is
            ' added, so the run ends with a plain "End" log entry.
            If bIsValidBuildVersion Then
                ' DoAcXilnexStore replaces myDs with the fetched DataSet that the four following
                ' calls read from. Each later call checks the error list first, so a failure in
                ' any step skips all steps after it.
                Call DoAcXilnexStore(pbarMaster, lblProgressStatus, eRscMaster, myDS)

                Call DoAcXilnexStoreLocationAs(pbarMaster, lblProgressStatus, eRscMaster, myDS)

                Call DoAcXilnexOutlet(pbarMaster, lblProgressStatus, eRscMaster, myDS)

                Call DoAcXilnexPaymentMethod(pbarMaster, lblProgressStatus, eRscMaster, myDS)

                Call DoAcXilnexPaymentMethodAs(pbarMaster, lblProgressStatus, eRscMaster, myDS)
            End If

        End If

        ' The label is reset whether or not any download ran.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Windows.Forms.Application.DoEvents()

        ' When any step failed, the end entry carries the collected error text, so messages from
        ' all steps appear together in one log entry.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Xilnex Setting Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Xilnex Setting Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Fetches all five Xilnex setting tables in one server call, names them for the later methods,
    ''' then applies the store table. Because myDs is ByRef, the caller's DataSet variable is
    ''' replaced by the fetched one.
    ''' </summary>
    Private Sub DoAcXilnexStore(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myStrSQL As String = SmartSQLClient.Instance.GetPOSCounterUpload

        Dim mySortCmd As New StringBuilder
        ' The procedure's result sets are named by position below, so the server must return them
        ' in this order: store, location mapping, outlet, payment method, payment method mapping.
        mySortCmd.AppendLine("Exec pfSyncAcXilnexStoreSelectAll @AcLocationID#s, @AcClientSocketID#s")

        Dim cmd As New SmartCommand(mySortCmd.ToString)


        cmd.SetParameter("AcLocationID", myStrSQL)
        cmd.SetParameter("AcClientSocketID", AcClientSocketID)

        Try

            ' The bar is nudged once before and once after the fetch to show activity; it is reset
            ' with a real maximum once the row count is known.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            myDs = cmd.ExecuteDataSet(erscMaster)

            ' If fewer than five tables come back, one of these indexes throws, the Catch records
            ' it, and every later step is skipped.
            myDs.Tables(0).TableName = "AcXilnexStore"
            myDs.Tables(1).TableName = "AcXilnexStoreLocationAs"
            myDs.Tables(2).TableName = "AcXilnexOutlet"
            myDs.Tables(3).TableName = "AcXilnexPaymentMethod"
            myDs.Tables(4).TableName = "AcXilnexPaymentMethodAs"

            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' Any failure in the fetch or the renaming is stored as the full exception text, which
            ' includes the stack trace, instead of propagating; the Count check below then skips
            ' the apply step.
            erscMaster.Add(ex.ToString)
        End Try

        Dim myDT As DataTable
        Dim myRow As DataRow
        Dim intCounter As Integer
        Dim intTotal As Integer

        ' The later Do methods use this same check to learn that the fetch failed.
        If erscMaster.Count = 0 Then

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting xilnex store data...")
            Windows.Forms.Application.DoEvents()

            myDT = myDs.Tables("AcXilnexStore")

            intCounter = 0
            intTotal = myDT.Rows.Count

            ' The bar is rescaled to the row count so each row moves it one step; with 4 stores it
            ' goes from 0 to 4 of 4 while the label runs from [1/4] to [4/4].
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying store data..."))
            Windows.Forms.Application.DoEvents()

            ' Each downloaded row is upserted on its own. A failing row adds its message to
            ' erscMaster, but the loop continues, so the rows after it are still applied.
            For Each myRow In myDT.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                intCounter = intCounter + 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying store data [{0}/{1}]...", intCounter.ToString, intTotal.ToString))
                Windows.Forms.Application.DoEvents()

                ' A new stored-procedure command with a 120-second timeout is built for each row;
                ' no connection is set on it here, and it is handed to SmartSQLClient to run.
                Dim objCmd As New SqlCommand
                objCmd.CommandType = CommandType.StoredProcedure
                objCmd.CommandText = "pfSyncAcXilnexStoreAddNewUpdateExists"
                objCmd.CommandTimeout = 120

                ' Using disposes the command at the end of each row, including when one of the
                ' conversions below throws.
                Using objCmd

                    ' Text columns are sent through ToString, so a DBNull value reaches the
                    ' procedure as an empty string rather than as SQL NULL.
                    objCmd.Parameters.Add("@AcXilnexStoreID", SqlDbType.NVarChar).Value = myRow("AcXilnexStoreID").ToString
                    objCmd.Parameters.Add("@AcXilnexStoreDesc", SqlDbType.NVarChar).Value = myRow("AcXilnexStoreDesc").ToString
                    objCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myRow("AcCompanyID").ToString
                    objCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myRow("IsActive").ToString
                    objCmd.Parameters.Add("@XilnexAPIUrl", SqlDbType.NVarChar).Value = myRow("XilnexAPIUrl").ToString
                    objCmd.Parameters.Add("@XilnexAPIKeyAppID", SqlDbType.NVarChar).Value = myRow("XilnexAPIKeyAppID").ToString
                    objCmd.Parameters.Add("@XilnexAPIKeyToken", SqlDbType.NVarChar).Value = myRow("XilnexAPIKeyToken").ToString
                    objCmd.Parameters.Add("@XilnexAPIKeyAuth", SqlDbType.NVarChar).Value = myRow("XilnexAPIKeyAuth").ToString
                    objCmd.Parameters.Add("@XilnexAPIKeyIdempotencyKey", SqlDbType.NVarChar).Value = myRow("XilnexAPIKeyIdempotencyKey").ToString

                    objCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myRow("CreateBy").ToString
                    ' The date and Stamp columns are converted rather than stringified, so they
                    ' must hold values. Convert.ToDateTime and Convert.ToInt32 throw on DBNull,
                    ' and that exception is not caught inside this method, so it reaches the
                    ' caller of SynchronizeData.
                    objCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("CreateDate"))
                    objCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myRow("EditBy").ToString
                    objCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("EditDate"))
                    objCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myRow("Stamp"))

                    Dim myResMaster As New SmartAccErrMsgList
                    ' Reading Result blocks until the call finishes, so rows are applied one at a
                    ' time in table order.
                    myResMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmd).Result
                    If myResMaster.Count > 0 Then
                        ' The row's error text goes into the caller's list, and any entry there
                        ' also blocks the delete pass below.
                        erscMaster.Add(myResMaster.Text)
                    End If

                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists store data if any..."))
            Windows.Forms.Application.DoEvents()

            ' The delete pass runs only when every upsert succeeded, so a partially applied
            ' download never removes local rows.
            If erscMaster.Count = 0 Then

                ' Reads every store ID currently held locally, to compare with the downloaded
                ' table.
                Dim myCmd As New SmartSQLClientCommand("Select AcXilnexStoreID From AcXilnexStore")
                Dim myRes As DataTable = myCmd.ExecuteDataTable(erscMaster)
                Dim myParamDataRow As DataRow

                For Each myParamDataRow In myRes.Rows
                    Dim myMasterCmd As New SmartCommand("AcXilnexStoreID=@AcXilnexStoreID#s")
                    myMasterCmd.SetParameter("AcXilnexStoreID", myParamDataRow.Item("AcXilnexStoreID").ToString)

                    ' Looks up the local ID in the downloaded table, using a filter expression
                    ' that SmartCommand builds from the key. No match means the server no longer
                    ' sends that store; for example, with A and B downloaded and A, B and C held
                    ' locally, only C is deleted.
                    Dim myDR() As DataRow = myDT.Select(myMasterCmd.GenerateScript(False))
                    If myDR.Length = 0 Then
                        Dim mySortingCommand As New StringBuilder()
                        mySortingCommand.AppendLine("Delete AcXilnexStore Where AcXilnexStoreID=@AcXilnexStoreID#s")

                        Dim myDeleteCmd As New SmartSQLClientCommand(mySortingCommand.ToString)

                        myDeleteCmd.SetParameter("AcXilnexStoreID", myParamDataRow.Item("AcXilnexStoreID").ToString)
                        ' Deletes report into the same error list as the upserts.
                        myDeleteCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the location mapping table with the same upsert-then-delete steps as the store
    ''' method. It does no fetch of its own, so it must run after DoAcXilnexStore has filled myDs.
    ''' </summary>
    Private Sub DoAcXilnexStoreLocationAs(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myDT As DataTable
        Dim myRow As DataRow
        Dim intCounter As Integer
        Dim intTotal As Integer

        ' Skips entirely if the fetch or an earlier step recorded an error.
        If erscMaster.Count = 0 Then

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting location mapping data...")
            Windows.Forms.Application.DoEvents()

            ' This table name was assigned during the fetch in DoAcXilnexStore.
            myDT = myDs.Tables("AcXilnexStoreLocationAs")

            intCounter = 0
            intTotal = myDT.Rows.Count

            ' The bar is rescaled to this table's row count, so it restarts from zero for each
            ' step.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying location mapping data...")
            Windows.Forms.Application.DoEvents()

            ' Rows are applied one by one, and a failing row does not stop the loop.
            For Each myRow In myDT.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                intCounter = intCounter + 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying location mapping data [{0}/{1}]...", intCounter.ToString, intTotal.ToString))
                Windows.Forms.Application.DoEvents()

                Dim objCmd As New SqlCommand
                objCmd.CommandType = CommandType.StoredProcedure
                objCmd.CommandText = "pfSyncAcXilnexStoreLocationAsAddNewUpdateExists"
                objCmd.CommandTimeout = 120

                Using objCmd

                    ' Each mapping row links a store, a location and an outlet, and all of these
                    ' IDs are sent as text.
                    objCmd.Parameters.Add("@AcXilnexStoreLocationAsID", SqlDbType.NVarChar).Value = myRow("AcXilnexStoreLocationAsID").ToString
                    objCmd.Parameters.Add("@AcXilnexStoreID", SqlDbType.NVarChar).Value = myRow("AcXilnexStoreID").ToString
                    objCmd.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = myRow("AcLocationID").ToString
                    objCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myRow("AcCompanyID").ToString
                    objCmd.Parameters.Add("@AcXilnexOutletID", SqlDbType.NVarChar).Value = myRow("AcXilnexOutletID").ToString
                    objCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myRow("IsActive").ToString
                    objCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myRow("CreateBy").ToString
                    ' As in the store step, DBNull in a date or Stamp column throws here instead
                    ' of being recorded in the error list.
                    objCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("CreateDate"))
                    objCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myRow("EditBy").ToString
                    objCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("EditDate"))
                    objCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myRow("Stamp"))

                    Dim myResMaster As New SmartAccErrMsgList
                    ' Blocks on each call, so the mappings are applied in table order.
                    myResMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmd).Result
                    If myResMaster.Count > 0 Then
                        erscMaster.Add(myResMaster.Text)
                    End If

                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists location mapping data if any..."))
            Windows.Forms.Application.DoEvents()

            ' Pruning only follows a fully successful apply, so stale mappings are kept whenever
            ' any upsert failed.
            If erscMaster.Count = 0 Then
                Dim myCmd As New SmartSQLClientCommand("Select AcXilnexStoreLocationAsID From AcXilnexStoreLocationAs")
                Dim myRes As DataTable = myCmd.ExecuteDataTable(erscMaster)
                Dim myParamDataRow As DataRow

                For Each myParamDataRow In myRes.Rows
                    Dim myMasterCmd As New SmartCommand("AcXilnexStoreLocationAsID=@AcXilnexStoreLocationAsID#s")
                    myMasterCmd.SetParameter("AcXilnexStoreLocationAsID", myParamDataRow.Item("AcXilnexStoreLocationAsID").ToString)

                    ' A local mapping ID that is not in the downloaded table is deleted; IDs
                    ' present in both are kept.
                    Dim myDR() As DataRow = myDT.Select(myMasterCmd.GenerateScript(False))
                    If myDR.Length = 0 Then
                        Dim mySortingCommand As New StringBuilder()
                        mySortingCommand.AppendLine("Delete AcXilnexStoreLocationAs Where AcXilnexStoreLocationAsID=@AcXilnexStoreLocationAsID#s")

                        Dim myDeleteCmd As New SmartSQLClientCommand(mySortingCommand.ToString)

                        myDeleteCmd.SetParameter("AcXilnexStoreLocationAsID", myParamDataRow.Item("AcXilnexStoreLocationAsID").ToString)
                        myDeleteCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the outlet table, the widest of the five, with the same upsert-then-delete steps; it
    ''' reads its table from the DataSet filled by DoAcXilnexStore.
    ''' </summary>
    Private Sub DoAcXilnexOutlet(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myDT As DataTable
        Dim myRow As DataRow
        Dim intCounter As Integer
        Dim intTotal As Integer

        ' Skips entirely if any earlier step recorded an error.
        If erscMaster.Count = 0 Then

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting outlet data...")
            Windows.Forms.Application.DoEvents()

            myDT = myDs.Tables("AcXilnexOutlet")

            intCounter = 0
            intTotal = myDT.Rows.Count

            ' The bar restarts at zero with one step per outlet row.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying outlet data...")
            Windows.Forms.Application.DoEvents()

            ' Each outlet row is upserted on its own, and a failure is recorded without stopping
            ' the loop.
            For Each myRow In myDT.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                intCounter = intCounter + 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying outlet data [{0}/{1}]...", intCounter.ToString, intTotal.ToString))
                Windows.Forms.Application.DoEvents()

                Dim objCmd As New SqlCommand
                objCmd.CommandType = CommandType.StoredProcedure
                objCmd.CommandText = "pfSyncAcXilnexOutletAddNewUpdateExists"
                objCmd.CommandTimeout = 120

                Using objCmd
                    ' Every Xilnex_ text column is passed through ToString, including the
                    ' date-named branch fields, so their format is whatever the DataTable value's
                    ' ToString produces, and DBNull becomes an empty string.
                    objCmd.Parameters.Add("@AcXilnexOutletID", SqlDbType.NVarChar).Value = myRow("AcXilnexOutletID").ToString
                    objCmd.Parameters.Add("@AcXilnexOutletDesc", SqlDbType.NVarChar).Value = myRow("AcXilnexOutletDesc").ToString
                    objCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myRow("AcCompanyID").ToString
                    objCmd.Parameters.Add("@Xilnex_PrintedName", SqlDbType.NVarChar).Value = myRow("Xilnex_PrintedName").ToString
                    objCmd.Parameters.Add("@Xilnex_PrintedAddress", SqlDbType.NVarChar).Value = myRow("Xilnex_PrintedAddress").ToString
                    objCmd.Parameters.Add("@Xilnex_MainContactEmail", SqlDbType.NVarChar).Value = myRow("Xilnex_MainContactEmail").ToString
                    objCmd.Parameters.Add("@Xilnex_MainContact", SqlDbType.NVarChar).Value = myRow("Xilnex_MainContact").ToString
                    objCmd.Parameters.Add("@Xilnex_MainContactTel", SqlDbType.NVarChar).Value = myRow("Xilnex_MainContactTel").ToString
                    objCmd.Parameters.Add("@Xilnex_RegistrationNumber", SqlDbType.NVarChar).Value = myRow("Xilnex_RegistrationNumber").ToString
                    objCmd.Parameters.Add("@Xilnex_GstRegistrationNumber", SqlDbType.NVarChar).Value = myRow("Xilnex_GstRegistrationNumber").ToString
                    objCmd.Parameters.Add("@Xilnex_OutletType", SqlDbType.NVarChar).Value = myRow("Xilnex_OutletType").ToString
                    objCmd.Parameters.Add("@Xilnex_LocationEntity", SqlDbType.NVarChar).Value = myRow("Xilnex_LocationEntity").ToString
                    objCmd.Parameters.Add("@Xilnex_OutletLocation", SqlDbType.NVarChar).Value = myRow("Xilnex_OutletLocation").ToString
                    objCmd.Parameters.Add("@Xilnex_Country", SqlDbType.NVarChar).Value = myRow("Xilnex_Country").ToString
                    objCmd.Parameters.Add("@Xilnex_Fax", SqlDbType.NVarChar).Value = myRow("Xilnex_Fax").ToString
                    objCmd.Parameters.Add("@Xilnex_OutletOwnership", SqlDbType.NVarChar).Value = myRow("Xilnex_OutletOwnership").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchCode", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchCode").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchCreatedDate", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchCreatedDate").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchCompletionDate", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchCompletionDate").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchCreatedBy", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchCreatedBy").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchOpeningDate", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchOpeningDate").ToString
                    objCmd.Parameters.Add("@Xilnex_FinancialDimension", SqlDbType.NVarChar).Value = myRow("Xilnex_FinancialDimension").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchGroup", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchGroup").ToString
                    objCmd.Parameters.Add("@Xilnex_OwnershipStatus", SqlDbType.NVarChar).Value = myRow("Xilnex_OwnershipStatus").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchRental", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchRental").ToString
                    objCmd.Parameters.Add("@Xilnex_BranchSize", SqlDbType.NVarChar).Value = myRow("Xilnex_BranchSize").ToString
                    objCmd.Parameters.Add("@Xilnex_LocationLatitude", SqlDbType.NVarChar).Value = myRow("Xilnex_LocationLatitude").ToString
                    objCmd.Parameters.Add("@Xilnex_LocationLongitude", SqlDbType.NVarChar).Value = myRow("Xilnex_LocationLongitude").ToString
                    objCmd.Parameters.Add("@Xilnex_WeatherLocation", SqlDbType.NVarChar).Value = myRow("Xilnex_WeatherLocation").ToString
                    objCmd.Parameters.Add("@Xilnex_ProjetCode", SqlDbType.NVarChar).Value = myRow("Xilnex_ProjetCode").ToString
                    objCmd.Parameters.Add("@Xilnex_AreaCode", SqlDbType.NVarChar).Value = myRow("Xilnex_AreaCode").ToString
                    objCmd.Parameters.Add("@Xilnex_IsOutletOperate", SqlDbType.NVarChar).Value = myRow("Xilnex_IsOutletOperate").ToString
                    objCmd.Parameters.Add("@Xilnex_DeliveryAddress", SqlDbType.NVarChar).Value = myRow("Xilnex_DeliveryAddress").ToString
                    objCmd.Parameters.Add("@Xilnex_DeliveryCity", SqlDbType.NVarChar).Value = myRow("Xilnex_DeliveryCity").ToString
                    objCmd.Parameters.Add("@Xilnex_DeliveryState", SqlDbType.NVarChar).Value = myRow("Xilnex_DeliveryState").ToString
                    objCmd.Parameters.Add("@Xilnex_DeliveryPostcode", SqlDbType.NVarChar).Value = myRow("Xilnex_DeliveryPostcode").ToString
                    objCmd.Parameters.Add("@Xilnex_DeliveryCountry", SqlDbType.NVarChar).Value = myRow("Xilnex_DeliveryCountry").ToString
                    objCmd.Parameters.Add("@Xilnex_BusinessHour", SqlDbType.NVarChar).Value = myRow("Xilnex_BusinessHour").ToString
                    objCmd.Parameters.Add("@Xilnex_ByodProfile", SqlDbType.NVarChar).Value = myRow("Xilnex_ByodProfile").ToString
                    objCmd.Parameters.Add("@Xilnex_CompanyDisplayName", SqlDbType.NVarChar).Value = myRow("Xilnex_CompanyDisplayName").ToString
                    ' TimeZone is converted to Int, so a DBNull or non-numeric value here throws
                    ' before the procedure runs.
                    objCmd.Parameters.Add("@Xilnex_TimeZone", SqlDbType.Int).Value = Convert.ToInt32(myRow("Xilnex_TimeZone"))
                    objCmd.Parameters.Add("@Xilnex_LocationId", SqlDbType.NVarChar).Value = myRow("Xilnex_LocationId").ToString
                    objCmd.Parameters.Add("@Xilnex_LocationName", SqlDbType.NVarChar).Value = myRow("Xilnex_LocationName").ToString
                    objCmd.Parameters.Add("@Xilnex_BusinessOffday", SqlDbType.NVarChar).Value = myRow("Xilnex_BusinessOffday").ToString
                    objCmd.Parameters.Add("@Xilnex_EnableSignalRServiceBus", SqlDbType.NVarChar).Value = myRow("Xilnex_EnableSignalRServiceBus").ToString
                    objCmd.Parameters.Add("@Xilnex_CompanyLogo", SqlDbType.NVarChar).Value = myRow("Xilnex_CompanyLogo").ToString
                    ' KitchenPreparationTime is the other Xilnex_ field converted to Int, and it
                    ' has the same rule: it must hold a number.
                    objCmd.Parameters.Add("@Xilnex_KitchenPreparationTime", SqlDbType.Int).Value = Convert.ToInt32(myRow("Xilnex_KitchenPreparationTime"))
                    objCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myRow("CreateBy").ToString
                    ' The audit columns follow the same conversion rules as in the other tables.
                    objCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("CreateDate"))
                    objCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myRow("EditBy").ToString
                    objCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("EditDate"))
                    objCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myRow("Stamp"))

                    Dim myResMaster As New SmartAccErrMsgList
                    ' Blocks per row; any returned message is added to the shared list and stops
                    ' the delete pass below.
                    myResMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmd).Result
                    If myResMaster.Count > 0 Then
                        erscMaster.Add(myResMaster.Text)
                    End If

                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists location mapping data if any..."))
            Windows.Forms.Application.DoEvents()

            ' Outlets are pruned only after every outlet upsert succeeded.
            If erscMaster.Count = 0 Then
                Dim myCmd As New SmartSQLClientCommand("Select AcXilnexOutletID From AcXilnexOutlet")
                Dim myRes As DataTable = myCmd.ExecuteDataTable(erscMaster)
                Dim myParamDataRow As DataRow

                For Each myParamDataRow In myRes.Rows
                    Dim myMasterCmd As New SmartCommand("AcXilnexOutletID=@AcXilnexOutletID#s")
                    myMasterCmd.SetParameter("AcXilnexOutletID", myParamDataRow.Item("AcXilnexOutletID").ToString)

                    ' An outlet ID held locally but absent from the download is deleted.
                    Dim myDR() As DataRow = myDT.Select(myMasterCmd.GenerateScript(False))
                    If myDR.Length = 0 Then
                        Dim mySortingCommand As New StringBuilder()
                        mySortingCommand.AppendLine("Delete AcXilnexOutlet Where AcXilnexOutletID=@AcXilnexOutletID#s")

                        Dim myDeleteCmd As New SmartSQLClientCommand(mySortingCommand.ToString)

                        myDeleteCmd.SetParameter("AcXilnexOutletID", myParamDataRow.Item("AcXilnexOutletID").ToString)
                        myDeleteCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the payment method table with the same upsert-then-delete steps, reading its table
    ''' from the DataSet filled by DoAcXilnexStore.
    ''' </summary>
    Private Sub DoAcXilnexPaymentMethod(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myDT As DataTable
        Dim myRow As DataRow
        Dim intCounter As Integer
        Dim intTotal As Integer

        ' Skips entirely if any earlier step recorded an error.
        If erscMaster.Count = 0 Then

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting payment method data...")
            Windows.Forms.Application.DoEvents()

            myDT = myDs.Tables("AcXilnexPaymentMethod")

            intCounter = 0
            intTotal = myDT.Rows.Count

            ' The bar restarts at zero with one step per payment method row.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying payment method data...")
            Windows.Forms.Application.DoEvents()

            ' Each payment method row is upserted on its own, and a failing row does not stop the
            ' loop.
            For Each myRow In myDT.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                intCounter = intCounter + 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying payment method data [{0}/{1}]...", intCounter.ToString, intTotal.ToString))
                Windows.Forms.Application.DoEvents()

                Dim objCmd As New SqlCommand
                objCmd.CommandType = CommandType.StoredProcedure
                objCmd.CommandText = "pfSyncAcXilnexPaymentMethodAddNewUpdateExists"
                objCmd.CommandTimeout = 120

                Using objCmd

                    ' Only the ID, the description and the active flag are sent, together with the
                    ' audit columns.
                    objCmd.Parameters.Add("@AcXilnexPaymentMethodID", SqlDbType.NVarChar).Value = myRow("AcXilnexPaymentMethodID").ToString
                    objCmd.Parameters.Add("@AcXilnexPaymentMethodDesc", SqlDbType.NVarChar).Value = myRow("AcXilnexPaymentMethodDesc").ToString
                    objCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = myRow("IsActive").ToString

                    objCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myRow("CreateBy").ToString
                    ' A DBNull date or Stamp throws here rather than being recorded in the error
                    ' list.
                    objCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("CreateDate"))
                    objCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myRow("EditBy").ToString
                    objCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("EditDate"))
                    objCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myRow("Stamp"))

                    Dim myResMaster As New SmartAccErrMsgList
                    ' Blocks per row, so methods are applied in table order.
                    myResMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmd).Result
                    If myResMaster.Count > 0 Then
                        erscMaster.Add(myResMaster.Text)
                    End If

                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists payment method data if any..."))
            Windows.Forms.Application.DoEvents()

            ' Payment methods are pruned only after a fully successful apply.
            If erscMaster.Count = 0 Then
                Dim myCmd As New SmartSQLClientCommand("Select AcXilnexPaymentMethodID From AcXilnexPaymentMethod")
                Dim myRes As DataTable = myCmd.ExecuteDataTable(erscMaster)
                Dim myParamDataRow As DataRow

                For Each myParamDataRow In myRes.Rows
                    Dim myMasterCmd As New SmartCommand("AcXilnexPaymentMethodID=@AcXilnexPaymentMethodID#s")
                    myMasterCmd.SetParameter("AcXilnexPaymentMethodID", myParamDataRow.Item("AcXilnexPaymentMethodID").ToString)

                    ' A local payment method ID missing from the downloaded table is deleted.
                    Dim myDR() As DataRow = myDT.Select(myMasterCmd.GenerateScript(False))
                    If myDR.Length = 0 Then
                        Dim mySortingCommand As New StringBuilder()
                        mySortingCommand.AppendLine("Delete AcXilnexPaymentMethod Where AcXilnexPaymentMethodID=@AcXilnexPaymentMethodID#s")

                        Dim myDeleteCmd As New SmartSQLClientCommand(mySortingCommand.ToString)

                        myDeleteCmd.SetParameter("AcXilnexPaymentMethodID", myParamDataRow.Item("AcXilnexPaymentMethodID").ToString)
                        myDeleteCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the payment method mapping table, the last table taken from the DataSet that
    ''' DoAcXilnexStore filled, with the same upsert-then-delete steps.
    ''' </summary>
    Private Sub DoAcXilnexPaymentMethodAs(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myDT As DataTable
        Dim myRow As DataRow
        Dim intCounter As Integer
        Dim intTotal As Integer

        ' Skips entirely if any earlier step recorded an error.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting payment method mapping data...")
            Windows.Forms.Application.DoEvents()

            myDT = myDs.Tables("AcXilnexPaymentMethodAs")

            intCounter = 0
            intTotal = myDT.Rows.Count

            ' The bar restarts at zero with one step per mapping row.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying payment method mapping data...")
            Windows.Forms.Application.DoEvents()

            ' Each mapping row is upserted on its own, and a failure is recorded without stopping
            ' the loop.
            For Each myRow In myDT.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                intCounter = intCounter + 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying payment method mapping data [{0}/{1}]...", intCounter.ToString, intTotal.ToString))
                Windows.Forms.Application.DoEvents()

                Dim objCmd As New SqlCommand
                objCmd.CommandType = CommandType.StoredProcedure
                objCmd.CommandText = "pfSyncAcXilnexPaymentMethodAsAddNewUpdateExists"
                objCmd.CommandTimeout = 120

                Using objCmd

                    ' Each mapping row ties a payment method to a local payment code.
                    objCmd.Parameters.Add("@AcXilnexPaymentMethodAsID", SqlDbType.NVarChar).Value = myRow("AcXilnexPaymentMethodAsID").ToString
                    objCmd.Parameters.Add("@AcXilnexPaymentMethodID", SqlDbType.NVarChar).Value = myRow("AcXilnexPaymentMethodID").ToString
                    objCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = myRow("AcCompanyID").ToString
                    ' ItemNo is sent as Int and ItemDisplaySeq as Decimal, so a display sequence
                    ' such as 1.5 keeps its fraction. Both conversions throw on DBNull or
                    ' non-numeric values.
                    objCmd.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(myRow("ItemNo"))
                    objCmd.Parameters.Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(myRow("ItemDisplaySeq"))
                    objCmd.Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = myRow("AcPaymentCode").ToString
                    objCmd.Parameters.Add("@ItemRemark1", SqlDbType.NVarChar).Value = myRow("ItemRemark1").ToString
                    objCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myRow("CreateBy").ToString
                    objCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("CreateDate"))
                    objCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myRow("EditBy").ToString
                    objCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("EditDate"))
                    objCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myRow("Stamp"))

                    Dim myResMaster As New SmartAccErrMsgList
                    ' Blocks per row, and any returned message is added to the shared list.
                    myResMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmd).Result
                    If myResMaster.Count > 0 Then
                        erscMaster.Add(myResMaster.Text)
                    End If

                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists payment method mapping data if any..."))
            Windows.Forms.Application.DoEvents()

            ' Mappings are pruned only after every mapping upsert succeeded.
            If erscMaster.Count = 0 Then
                Dim myCmd As New SmartSQLClientCommand("Select AcXilnexPaymentMethodAsID From AcXilnexPaymentMethodAs")
                Dim myRes As DataTable = myCmd.ExecuteDataTable(erscMaster)
                Dim myParamDataRow As DataRow

                For Each myParamDataRow In myRes.Rows
                    Dim myMasterCmd As New SmartCommand("AcXilnexPaymentMethodAsID=@AcXilnexPaymentMethodAsID#s")
                    myMasterCmd.SetParameter("AcXilnexPaymentMethodAsID", myParamDataRow.Item("AcXilnexPaymentMethodAsID").ToString)

                    ' A local mapping ID that is not in the download is deleted.
                    Dim myDR() As DataRow = myDT.Select(myMasterCmd.GenerateScript(False))
                    If myDR.Length = 0 Then
                        Dim mySortingCommand As New StringBuilder()
                        mySortingCommand.AppendLine("Delete AcXilnexPaymentMethodAs Where AcXilnexPaymentMethodAsID=@AcXilnexPaymentMethodAsID#s")

                        Dim myDeleteCmd As New SmartSQLClientCommand(mySortingCommand.ToString)

                        myDeleteCmd.SetParameter("AcXilnexPaymentMethodAsID", myParamDataRow.Item("AcXilnexPaymentMethodAsID").ToString)
                        myDeleteCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fetches and applies the Xilnex stock table in its own server call, separate from the DataSet
    ''' that DoAcXilnexStore fetches. Since it replaces myDs with a one-table DataSet, running it
    ''' between DoAcXilnexStore and the other Do methods would leave them without their tables.
    ''' </summary>
    Private Sub DoAcXilnexStockCompany(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim myStrSQL As String = SmartSQLClient.Instance.GetPOSCounterUpload

        Dim mySortCmd As New StringBuilder
        ' Uses the same location and client socket parameters as the store fetch.
        mySortCmd.AppendLine("Exec pfSyncAcXilnexStockCompanySelectAll @AcLocationID#s, @AcClientSocketID#s")

        Dim cmd As New SmartCommand(mySortCmd.ToString)


        cmd.SetParameter("AcLocationID", myStrSQL)
        cmd.SetParameter("AcClientSocketID", AcClientSocketID)

        Try

            ' The bar is nudged before and after the fetch, as in the store step.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            myDs = cmd.ExecuteDataSet(erscMaster)

            ' Only the first result set is named and used.
            myDs.Tables(0).TableName = "AcXilnexStockCompany"

            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' Fetch failures are stored as exception text, and the apply step below is skipped.
            erscMaster.Add(ex.ToString)
        End Try

        Dim myDT As DataTable
        Dim myRow As DataRow
        Dim intCounter As Integer
        Dim intTotal As Integer

        ' Applies only when the fetch and every earlier step were error-free.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting xilnex stock data...")
            Windows.Forms.Application.DoEvents()

            myDT = myDs.Tables("AcXilnexStockCompany")

            intCounter = 0
            intTotal = myDT.Rows.Count

            ' The bar restarts at zero with one step per stock row.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock data..."))
            Windows.Forms.Application.DoEvents()

            ' Each stock row is upserted on its own, and a failure does not stop the loop.
            For Each myRow In myDT.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                intCounter = intCounter + 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock data [{0}/{1}]...", intCounter.ToString, intTotal.ToString))
                Windows.Forms.Application.DoEvents()

                Dim objCmd As New SqlCommand
                objCmd.CommandType = CommandType.StoredProcedure
                objCmd.CommandText = "pfSyncAcXilnexStockCompanyAddNewUpdateExists"
                objCmd.CommandTimeout = 120

                Using objCmd

                    ' AcXilnexItemID is sent as BigInt, the only 64-bit key in this class, so it
                    ' must hold a whole number within Int64 range.
                    objCmd.Parameters.Add("@AcXilnexItemID", SqlDbType.BigInt).Value = Convert.ToInt64(myRow("AcXilnexItemID"))
                    objCmd.Parameters.Add("@AcXilnexItemCode", SqlDbType.NVarChar).Value = myRow("AcXilnexItemCode").ToString
                    objCmd.Parameters.Add("@XilnexUnitOfMeasurement", SqlDbType.NVarChar).Value = myRow("XilnexUnitOfMeasurement").ToString

                    objCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = myRow("CreateBy").ToString
                    ' A DBNull date or Stamp throws here rather than being recorded in the error
                    ' list.
                    objCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("CreateDate"))
                    objCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = myRow("EditBy").ToString
                    objCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(myRow("EditDate"))
                    objCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(myRow("Stamp"))

                    Dim myResMaster As New SmartAccErrMsgList
                    ' Blocks per row, and any returned message is added to the shared list.
                    myResMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmd).Result
                    If myResMaster.Count > 0 Then
                        erscMaster.Add(myResMaster.Text)
                    End If

                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists store data if any..."))
            Windows.Forms.Application.DoEvents()

            ' Stock rows are pruned only after every stock upsert succeeded.
            If erscMaster.Count = 0 Then

                Dim myCmd As New SmartSQLClientCommand("Select AcXilnexItemID From AcXilnexStockCompany")
                Dim myRes As DataTable = myCmd.ExecuteDataTable(erscMaster)
                Dim myParamDataRow As DataRow

                For Each myParamDataRow In myRes.Rows
                    Dim myMasterCmd As New SmartCommand("AcXilnexItemID=@AcXilnexItemID#s")
                    ' The numeric item ID is set as a string parameter when the filter expression
                    ' is built.
                    myMasterCmd.SetParameter("AcXilnexItemID", myParamDataRow.Item("AcXilnexItemID").ToString)

                    ' A local item ID with no match in the downloaded table is deleted; IDs
                    ' present in both are kept.
                    Dim myDR() As DataRow = myDT.Select(myMasterCmd.GenerateScript(False))
                    If myDR.Length = 0 Then
                        Dim mySortingCommand As New StringBuilder()
                        mySortingCommand.AppendLine("Delete AcXilnexStockCompany Where AcXilnexItemID=@AcXilnexItemID#s")

                        Dim myDeleteCmd As New SmartSQLClientCommand(mySortingCommand.ToString)

                        myDeleteCmd.SetParameter("AcXilnexItemID", myParamDataRow.Item("AcXilnexItemID").ToString)
                        myDeleteCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

End Class
