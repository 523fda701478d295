' Downloads Xilnex settings from the server and mirrors them into local tables: stores,
' store-to-location mappings, outlets, payment methods and payment method mappings.
' SynchronizeData reads a server check point first. It runs the Do steps only if the task is
' enabled and the installed versions are new enough. DoAcXilnexStore fetches one DataSet holding
' all five result sets and hands it back through the shared ByRef DataSet, which the next four
' steps read in turn. Each step upserts every downloaded row through a stored procedure, then
' deletes local rows whose ID is absent from the download. All steps append to one shared error
' list, and the four steps after the store step start only while that list is still empty.
Imports DevExpress.XtraEditors

''' <summary>
''' One call to SynchronizeData drives a whole pass. The private Do methods receive the progress
''' controls, the error list and the DataSet from it as arguments rather than keeping them in
''' fields.
''' </summary>
Public Class SyncXilnexSetting : Inherits SmartSync

#Region " Constructor "


    ''' <summary>
    ''' The base constructor runs first, and then the DownloadAll flag is stored as
    ''' IsFreshDownloadAll. Nothing else is prepared here.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.New()

        Me.IsFreshDownloadAll = DownloadAll
    End Sub

#End Region

#Region " Synchronize Data "

    ''' <summary>
    ''' Entry point for the download. Errors are reported by appending to eRscMaster, so the caller
    ''' must check its Count afterwards. A list that already holds errors on entry leaves
    ''' IsSyncEnabled False, so every Do step is skipped and only the start and end log entries are
    ''' written.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, _
                               ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, _
                               ByRef eRscMaster As SmartAccErrMsgList)

        ' The start and end entries use the same task label and SyncProcessBatchID, so both
        ' entries of one run can be matched in the log.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Xilnex Setting Download", SyncProcessBatchID), "", "")

        ' The value from GetPOSCounterUpload is sent as the AcLocationID parameter.
        ' DoAcXilnexStore reads it again itself rather than receiving it from here.
        Dim POSCounterUpload = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Starts empty, with no tables. DoAcXilnexStore replaces it through its ByRef parameter
        ' with the downloaded set. The later steps only index its tables while the error list is
        ' empty, and the list stays empty only if that download succeeded.
        Dim myDs As New DataSet("MyDataSet")

        ' Asks the server check-point procedure whether the XilnexSetting task is enabled for this
        ' location, socket and sync ID.
        Dim sqlCommand As New SmartCommand("EXEC pfSyncAcClientSocketSyncCheckPointSelect @AcLocationID#s, @AcClientSocketID#s, @AcClientSocketSyncID#s, @CheckPointTaskID#s")
        sqlCommand.SetParameter("AcLocationID", POSCounterUpload)
        sqlCommand.SetParameter("AcClientSocketID", Me.AcClientSocketID)
        sqlCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
        sqlCommand.SetParameter("CheckPointTaskID", "XilnexSetting")

        Dim dt As DataTable = sqlCommand.ExecuteDataTable(eRscMaster)

        ' Stays False unless the check point answers cleanly, so any query error disables the
        ' whole download.
        Dim IsSyncEnabled As Boolean = False
        ' The result is read only when the query reported no error. Rows(0) assumes the procedure
        ' returns at least one row.
        If eRscMaster.Count = 0 Then
            ' This is an exact, case-sensitive match: only the string Y enables the task. N, y, an
            ' empty value or DBNull (which ToString turns into an empty string) all leave it
            ' disabled.
            IsSyncEnabled = (dt.Rows(0)("IsSyncEnabled").ToString.Equals("Y"))
        End If

        If IsSyncEnabled = True Then

            ' Resets the label to a bare prefix before the steps write their own messages.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            ' DoEvents lets pending window messages run, so the label and bar repaint while this
            ' work holds the calling thread.
            Application.DoEvents()

            ' Both version properties are compared as strings, character by character, not as
            ' numbers. The gate works because the values share the fixed layout year.release Build
            ' NNNN with a four-digit, zero-padded build, so 2021.3 Build 0161 sorts before 2021.3
            ' Build 0200. VB And evaluates both sides, and both must pass.
            If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0161" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0142" Then
                ' Order matters here. DoAcXilnexStore is the only step in this sequence that
                ' downloads, and it fills myDs with the five tables the next four steps read. If
                ' it fails, it adds to eRscMaster, and each later step then skips on its own Count
                ' check.
                DoAcXilnexStore(pbarMaster, lblProgressStatus, eRscMaster, myDs)
                DoAcXilnexStoreLocationAs(pbarMaster, lblProgressStatus, eRscMaster, myDs)
                DoAcXilnexOutlet(pbarMaster, lblProgressStatus, eRscMaster, myDs)
                DoAcXilnexPaymentMethod(pbarMaster, lblProgressStatus, eRscMaster, myDs)
                DoAcXilnexPaymentMethodAs(pbarMaster, lblProgressStatus, eRscMaster, myDs)
            End If
        End If

        ' Runs whether or not the task was enabled, clearing the label back to the prefix.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()


        ' When the check point or any step failed, the End entry carries the full error text on a
        ' new line, so a run's failures are recorded beside its batch ID.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Xilnex Setting Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Xilnex Setting Download", SyncProcessBatchID), "", "")
        End If
    End Sub


    ''' <summary>
    ''' Downloads all five Xilnex tables in one call, then upserts and prunes the store table.
    ''' Unlike the steps after it, this method does not test erscMaster before downloading. Its
    ''' ByRef myDs returns the downloaded DataSet to SynchronizeData.
    ''' </summary>
    Private Sub DoAcXilnexStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, _
                                 ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)

        Dim POSCounterUpload = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' The server procedure returns five result sets for this location and socket, and they are
        ' renamed below by position.
        Dim scd As New SmartCommand("Exec pfSyncAcXilnexStoreSelectAll @AcLocationID#s, @AcClientSocketID#s")
        scd.SetParameter("AcLocationID", POSCounterUpload)
        scd.SetParameter("AcClientSocketID", Me.AcClientSocketID)

        Try
            ' The bar moves one step before the download and one step after it. Its position is
            ' reset to 0 once the row count is known.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Replaces the caller's DataSet, because myDs is ByRef. The later Do methods read this
            ' object.
            myDs = scd.ExecuteDataSet(erscMaster)
            ' Result sets are named by index, so the procedure must return them in exactly this
            ' order: store, store location mapping, outlet, payment method, payment method
            ' mapping. Fewer than five sets makes Tables(n) throw, and the Catch turns that into
            ' an error entry.
            myDs.Tables(0).TableName = "AcXilnexStore"
            myDs.Tables(1).TableName = "AcXilnexStoreLocationAs"
            myDs.Tables(2).TableName = "AcXilnexOutlet"
            myDs.Tables(3).TableName = "AcXilnexPaymentMethod"
            myDs.Tables(4).TableName = "AcXilnexPaymentMethodAs"
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            ' Any exception from the query or the renaming is recorded as text in the shared list
            ' rather than propagated. That skips the rest of this method and all later steps.
            erscMaster.Add(ex.ToString)
        End Try

        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting xilnex store data...")
            System.Windows.Forms.Application.DoEvents()

            ' Looked up by the name assigned above, so the renaming and this lookup must stay in
            ' step.
            Dim dtAcXilnexStore As DataTable = myDs.Tables.Item("AcXilnexStore")
            Dim i As Integer = 0
            Dim total As Integer = dtAcXilnexStore.Rows.Count
            ' Progress restarts at 0 with one step per row. For 3 rows the maximum is 3, and the
            ' label reads [1/3], [2/3], [3/3] as the bar advances.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, total)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying store data..."))
            System.Windows.Forms.Application.DoEvents()

            Dim sr As SmartAccErrMsgList

            For Each dr As DataRow In dtAcXilnexStore.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                i = i + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying store data [{0}/{1}]...", i.ToString, total.ToString))
                System.Windows.Forms.Application.DoEvents()

                ' A fresh command is built for each row and is disposed by the Using block below
                ' once its result has been read.
                Dim cmdd As New SqlClient.SqlCommand()
                cmdd.CommandType = CommandType.StoredProcedure
                cmdd.CommandText = "pfSyncAcXilnexStoreAddNewUpdateExists"
                ' Each upsert may run for up to 120 seconds before the command times out.
                cmdd.CommandTimeout = 120

                Using cmdd
                    With cmdd
                        ' ToString maps DBNull to an empty string, so null text columns reach the
                        ' procedure as empty strings, not as SQL NULL.
                        .Parameters.Add("@AcXilnexStoreID", SqlDbType.NVarChar).Value = dr("AcXilnexStoreID").ToString
                        .Parameters.Add("@AcXilnexStoreDesc", SqlDbType.NVarChar).Value = dr("AcXilnexStoreDesc").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString
                        .Parameters.Add("@XilnexAPIUrl", SqlDbType.NVarChar).Value = dr("XilnexAPIUrl").ToString
                        .Parameters.Add("@XilnexAPIKeyAppID", SqlDbType.NVarChar).Value = dr("XilnexAPIKeyAppID").ToString
                        .Parameters.Add("@XilnexAPIKeyToken", SqlDbType.NVarChar).Value = dr("XilnexAPIKeyToken").ToString
                        .Parameters.Add("@XilnexAPIKeyAuth", SqlDbType.NVarChar).Value = dr("XilnexAPIKeyAuth").ToString
                        .Parameters.Add("@XilnexAPIKeyIdempotencyKey", SqlDbType.NVarChar).Value = dr("XilnexAPIKeyIdempotencyKey").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                        ' Convert.ToDateTime and Convert.ToInt32 need a value. A DBNull in
                        ' CreateDate, EditDate or Stamp makes Convert throw InvalidCastException.
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))


                        sr = New SmartAccErrMsgList
                        ' .Result blocks until the asynchronous execution finishes, so rows are
                        ' written one at a time in table order. Any errors the call returns are
                        ' folded into erscMaster below.
                        sr = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdd).Result
                        ' A failed row does not stop the loop: the remaining rows are still sent.
                        ' The error does, however, block the prune pass below and every later
                        ' step.
                        If sr.Count > 0 Then
                            erscMaster.Add(sr.Text)
                        End If
                    End With
                End Using
            Next

            ' The label changes even when pruning is then skipped because of earlier errors.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists store data if any..."))
            System.Windows.Forms.Application.DoEvents()

            ' Pruning runs only after every upsert succeeded, so a partly applied download never
            ' removes local rows.
            If erscMaster.Count = 0 Then
                ' Reads every store ID now in the local table and deletes those absent from the
                ' download. For example, downloaded IDs A and B checked against local A, B and C
                ' delete only C.
                Dim sqlClientCommand As New SmartSQLClientCommand("Select AcXilnexStoreID From AcXilnexStore")
                Dim dt As DataTable = sqlClientCommand.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In dt.Rows

                    Dim sd As New SmartCommand("AcXilnexStoreID=@AcXilnexStoreID#s")
                    sd.SetParameter("AcXilnexStoreID", dr("AcXilnexStoreID").ToString)
                    ' DataTable.Select filters the downloaded rows in memory, using the expression
                    ' SmartCommand builds from this template and the ID. No match means the server
                    ' no longer sends that ID.
                    Dim foundRows() As DataRow = dtAcXilnexStore.Select(sd.GenerateScript(False))
                    If foundRows.Length = 0 Then
                        Dim sbCmd As New Text.StringBuilder
                        sbCmd.AppendLine("Delete AcXilnexStore Where AcXilnexStoreID=@AcXilnexStoreID#s")
                        Dim sCmd As New SmartSQLClientCommand(sbCmd.ToString)
                        sCmd.SetParameter("AcXilnexStoreID", dr("AcXilnexStoreID").ToString)
                        ' Any error from a delete is added to erscMaster, but the loop still goes
                        ' on to the remaining IDs.
                        sCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the store-to-location mapping table from myDs. It downloads nothing itself, so it
    ''' relies on DoAcXilnexStore having filled myDs earlier in the same run.
    ''' </summary>
    Private Sub DoAcXilnexStoreLocationAs(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        ' Skips everything when the check point or an earlier step has recorded an error. This
        ' also keeps it from indexing the table-less DataSet that SynchronizeData creates.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting location mapping data...")
            System.Windows.Forms.Application.DoEvents()

            Dim dtAcXilnexStoreLocationAs As DataTable = myDs.Tables.Item("AcXilnexStoreLocationAs")
            Dim i As Integer = 0
            Dim total As Integer = dtAcXilnexStoreLocationAs.Rows.Count
            ' Same progress pattern as the store step: reset to 0, with the maximum set to this
            ' table's row count.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, total)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying location mapping data...")
            System.Windows.Forms.Application.DoEvents()

            Dim sr As SmartAccErrMsgList

            For Each dr As DataRow In dtAcXilnexStoreLocationAs.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                i = i + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying location mapping data [{0}/{1}]...", i.ToString, total.ToString))
                System.Windows.Forms.Application.DoEvents()

                Dim cmdd As New SqlClient.SqlCommand()
                cmdd.CommandType = CommandType.StoredProcedure
                cmdd.CommandText = "pfSyncAcXilnexStoreLocationAsAddNewUpdateExists"
                cmdd.CommandTimeout = 120

                Using cmdd
                    With cmdd
                        ' The store ID, location ID and outlet ID are all sent as text, and blank
                        ' columns become empty strings.
                        .Parameters.Add("@AcXilnexStoreLocationAsID", SqlDbType.NVarChar).Value = dr("AcXilnexStoreLocationAsID").ToString
                        .Parameters.Add("@AcXilnexStoreID", SqlDbType.NVarChar).Value = dr("AcXilnexStoreID").ToString
                        .Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr("AcLocationID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                        .Parameters.Add("@AcXilnexOutletID", SqlDbType.NVarChar).Value = dr("AcXilnexOutletID").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))


                        sr = New SmartAccErrMsgList
                        ' Row-by-row upsert with the same handling as the store step: failures
                        ' accumulate, but the loop continues.
                        sr = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdd).Result
                        If sr.Count > 0 Then
                            erscMaster.Add(sr.Text)
                        End If
                    End With
                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists location mapping data if any..."))
            System.Windows.Forms.Application.DoEvents()

            ' Same prune rule as for stores, keyed on AcXilnexStoreLocationAsID and run only when
            ' every mapping upsert succeeded.
            If erscMaster.Count = 0 Then
                Dim sqlClientCommand As New SmartSQLClientCommand("Select AcXilnexStoreLocationAsID From AcXilnexStoreLocationAs")
                Dim dt As DataTable = sqlClientCommand.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In dt.Rows

                    Dim sd As New SmartCommand("AcXilnexStoreLocationAsID=@AcXilnexStoreLocationAsID#s")
                    sd.SetParameter("AcXilnexStoreLocationAsID", dr("AcXilnexStoreLocationAsID").ToString)
                    Dim foundRows() As DataRow = dtAcXilnexStoreLocationAs.Select(sd.GenerateScript(False))
                    If foundRows.Length = 0 Then
                        Dim sbCmd As New Text.StringBuilder
                        sbCmd.AppendLine("Delete AcXilnexStoreLocationAs Where AcXilnexStoreLocationAsID=@AcXilnexStoreLocationAsID#s")
                        Dim sCmd As New SmartSQLClientCommand(sbCmd.ToString)
                        sCmd.SetParameter("AcXilnexStoreLocationAsID", dr("AcXilnexStoreLocationAsID").ToString)
                        sCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Upserts and prunes the outlet table from the downloaded DataSet, following the same pattern
    ''' as the mapping step.
    ''' </summary>
    Private Sub DoAcXilnexOutlet(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting outlet data...")
            System.Windows.Forms.Application.DoEvents()

            Dim dtAcXilnexOutlet As DataTable = myDs.Tables.Item("AcXilnexOutlet")
            Dim i As Integer = 0
            Dim total As Integer = dtAcXilnexOutlet.Rows.Count
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, total)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying outlet data...")
            System.Windows.Forms.Application.DoEvents()

            Dim sr As SmartAccErrMsgList

            For Each dr As DataRow In dtAcXilnexOutlet.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                i = i + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying outlet data [{0}/{1}]...", i.ToString, total.ToString))
                System.Windows.Forms.Application.DoEvents()

                Dim cmdd As New SqlClient.SqlCommand()
                cmdd.CommandType = CommandType.StoredProcedure
                cmdd.CommandText = "pfSyncAcXilnexOutletAddNewUpdateExists"
                cmdd.CommandTimeout = 120

                Using cmdd
                    With cmdd
                        ' Most outlet columns are sent as NVarChar, including the branch date
                        ' columns, which pass through as strings rather than DateTime.
                        .Parameters.Add("@AcXilnexOutletID", SqlDbType.NVarChar).Value = dr("AcXilnexOutletID").ToString
                        .Parameters.Add("@AcXilnexOutletDesc", SqlDbType.NVarChar).Value = dr("AcXilnexOutletDesc").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                        .Parameters.Add("@Xilnex_PrintedName", SqlDbType.NVarChar).Value = dr("Xilnex_PrintedName").ToString
                        .Parameters.Add("@Xilnex_PrintedAddress", SqlDbType.NVarChar).Value = dr("Xilnex_PrintedAddress").ToString
                        .Parameters.Add("@Xilnex_MainContactEmail", SqlDbType.NVarChar).Value = dr("Xilnex_MainContactEmail").ToString
                        .Parameters.Add("@Xilnex_MainContact", SqlDbType.NVarChar).Value = dr("Xilnex_MainContact").ToString
                        .Parameters.Add("@Xilnex_MainContactTel", SqlDbType.NVarChar).Value = dr("Xilnex_MainContactTel").ToString
                        .Parameters.Add("@Xilnex_RegistrationNumber", SqlDbType.NVarChar).Value = dr("Xilnex_RegistrationNumber").ToString
                        .Parameters.Add("@Xilnex_GstRegistrationNumber", SqlDbType.NVarChar).Value = dr("Xilnex_GstRegistrationNumber").ToString
                        .Parameters.Add("@Xilnex_OutletType", SqlDbType.NVarChar).Value = dr("Xilnex_OutletType").ToString
                        .Parameters.Add("@Xilnex_LocationEntity", SqlDbType.NVarChar).Value = dr("Xilnex_LocationEntity").ToString
                        .Parameters.Add("@Xilnex_OutletLocation", SqlDbType.NVarChar).Value = dr("Xilnex_OutletLocation").ToString
                        .Parameters.Add("@Xilnex_Country", SqlDbType.NVarChar).Value = dr("Xilnex_Country").ToString
                        .Parameters.Add("@Xilnex_Fax", SqlDbType.NVarChar).Value = dr("Xilnex_Fax").ToString
                        .Parameters.Add("@Xilnex_OutletOwnership", SqlDbType.NVarChar).Value = dr("Xilnex_OutletOwnership").ToString
                        .Parameters.Add("@Xilnex_BranchCode", SqlDbType.NVarChar).Value = dr("Xilnex_BranchCode").ToString
                        .Parameters.Add("@Xilnex_BranchCreatedDate", SqlDbType.NVarChar).Value = dr("Xilnex_BranchCreatedDate").ToString
                        .Parameters.Add("@Xilnex_BranchCompletionDate", SqlDbType.NVarChar).Value = dr("Xilnex_BranchCompletionDate").ToString
                        .Parameters.Add("@Xilnex_BranchCreatedBy", SqlDbType.NVarChar).Value = dr("Xilnex_BranchCreatedBy").ToString
                        .Parameters.Add("@Xilnex_BranchOpeningDate", SqlDbType.NVarChar).Value = dr("Xilnex_BranchOpeningDate").ToString
                        .Parameters.Add("@Xilnex_FinancialDimension", SqlDbType.NVarChar).Value = dr("Xilnex_FinancialDimension").ToString
                        .Parameters.Add("@Xilnex_BranchGroup", SqlDbType.NVarChar).Value = dr("Xilnex_BranchGroup").ToString
                        .Parameters.Add("@Xilnex_OwnershipStatus", SqlDbType.NVarChar).Value = dr("Xilnex_OwnershipStatus").ToString
                        .Parameters.Add("@Xilnex_BranchRental", SqlDbType.NVarChar).Value = dr("Xilnex_BranchRental").ToString
                        .Parameters.Add("@Xilnex_BranchSize", SqlDbType.NVarChar).Value = dr("Xilnex_BranchSize").ToString
                        .Parameters.Add("@Xilnex_LocationLatitude", SqlDbType.NVarChar).Value = dr("Xilnex_LocationLatitude").ToString
                        .Parameters.Add("@Xilnex_LocationLongitude", SqlDbType.NVarChar).Value = dr("Xilnex_LocationLongitude").ToString
                        .Parameters.Add("@Xilnex_WeatherLocation", SqlDbType.NVarChar).Value = dr("Xilnex_WeatherLocation").ToString
                        .Parameters.Add("@Xilnex_ProjetCode", SqlDbType.NVarChar).Value = dr("Xilnex_ProjetCode").ToString
                        .Parameters.Add("@Xilnex_AreaCode", SqlDbType.NVarChar).Value = dr("Xilnex_AreaCode").ToString
                        .Parameters.Add("@Xilnex_IsOutletOperate", SqlDbType.NVarChar).Value = dr("Xilnex_IsOutletOperate").ToString
                        .Parameters.Add("@Xilnex_DeliveryAddress", SqlDbType.NVarChar).Value = dr("Xilnex_DeliveryAddress").ToString
                        .Parameters.Add("@Xilnex_DeliveryCity", SqlDbType.NVarChar).Value = dr("Xilnex_DeliveryCity").ToString
                        .Parameters.Add("@Xilnex_DeliveryState", SqlDbType.NVarChar).Value = dr("Xilnex_DeliveryState").ToString
                        .Parameters.Add("@Xilnex_DeliveryPostcode", SqlDbType.NVarChar).Value = dr("Xilnex_DeliveryPostcode").ToString
                        .Parameters.Add("@Xilnex_DeliveryCountry", SqlDbType.NVarChar).Value = dr("Xilnex_DeliveryCountry").ToString
                        .Parameters.Add("@Xilnex_BusinessHour", SqlDbType.NVarChar).Value = dr("Xilnex_BusinessHour").ToString
                        .Parameters.Add("@Xilnex_ByodProfile", SqlDbType.NVarChar).Value = dr("Xilnex_ByodProfile").ToString
                        .Parameters.Add("@Xilnex_CompanyDisplayName", SqlDbType.NVarChar).Value = dr("Xilnex_CompanyDisplayName").ToString
                        ' Xilnex_TimeZone and Xilnex_KitchenPreparationTime are the only Int
                        ' columns here besides Stamp. A DBNull in either one makes Convert.ToInt32
                        ' throw.
                        .Parameters.Add("@Xilnex_TimeZone", SqlDbType.Int).Value = Convert.ToInt32(dr("Xilnex_TimeZone"))
                        .Parameters.Add("@Xilnex_LocationId", SqlDbType.NVarChar).Value = dr("Xilnex_LocationId").ToString
                        .Parameters.Add("@Xilnex_LocationName", SqlDbType.NVarChar).Value = dr("Xilnex_LocationName").ToString
                        .Parameters.Add("@Xilnex_BusinessOffday", SqlDbType.NVarChar).Value = dr("Xilnex_BusinessOffday").ToString
                        .Parameters.Add("@Xilnex_EnableSignalRServiceBus", SqlDbType.NVarChar).Value = dr("Xilnex_EnableSignalRServiceBus").ToString
                        .Parameters.Add("@Xilnex_CompanyLogo", SqlDbType.NVarChar).Value = dr("Xilnex_CompanyLogo").ToString
                        .Parameters.Add("@Xilnex_KitchenPreparationTime", SqlDbType.Int).Value = Convert.ToInt32(dr("Xilnex_KitchenPreparationTime"))
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))


                        sr = New SmartAccErrMsgList
                        ' Each outlet row waits for its write to finish, so a long outlet table
                        ' holds this thread for the whole loop, with only the DoEvents calls
                        ' letting the window repaint.
                        sr = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdd).Result
                        If sr.Count > 0 Then
                            erscMaster.Add(sr.Text)
                        End If
                    End With
                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists location mapping data if any..."))
            System.Windows.Forms.Application.DoEvents()

            ' Prunes local outlets whose AcXilnexOutletID is absent from the download, and only
            ' when every outlet upsert succeeded.
            If erscMaster.Count = 0 Then
                Dim sqlClientCommand As New SmartSQLClientCommand("Select AcXilnexOutletID From AcXilnexOutlet")
                Dim dt As DataTable = sqlClientCommand.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In dt.Rows

                    Dim sd As New SmartCommand("AcXilnexOutletID=@AcXilnexOutletID#s")
                    sd.SetParameter("AcXilnexOutletID", dr("AcXilnexOutletID").ToString)
                    Dim foundRows() As DataRow = dtAcXilnexOutlet.Select(sd.GenerateScript(False))
                    If foundRows.Length = 0 Then
                        Dim sbCmd As New Text.StringBuilder
                        sbCmd.AppendLine("Delete AcXilnexOutlet Where AcXilnexOutletID=@AcXilnexOutletID#s")
                        Dim sCmd As New SmartSQLClientCommand(sbCmd.ToString)
                        sCmd.SetParameter("AcXilnexOutletID", dr("AcXilnexOutletID").ToString)
                        sCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Upserts and prunes the payment method table. Unlike the store, outlet and mapping rows, its
    ''' rows carry no AcCompanyID.
    ''' </summary>
    Private Sub DoAcXilnexPaymentMethod(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting payment method data...")
            System.Windows.Forms.Application.DoEvents()

            Dim dtAcXilnexPaymentMethod As DataTable = myDs.Tables.Item("AcXilnexPaymentMethod")
            Dim i As Integer = 0
            Dim total As Integer = dtAcXilnexPaymentMethod.Rows.Count
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, total)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying payment method data...")
            System.Windows.Forms.Application.DoEvents()

            Dim sr As SmartAccErrMsgList

            For Each dr As DataRow In dtAcXilnexPaymentMethod.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                i = i + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying payment method data [{0}/{1}]...", i.ToString, total.ToString))
                System.Windows.Forms.Application.DoEvents()

                Dim cmdd As New SqlClient.SqlCommand()
                cmdd.CommandType = CommandType.StoredProcedure
                cmdd.CommandText = "pfSyncAcXilnexPaymentMethodAddNewUpdateExists"
                cmdd.CommandTimeout = 120

                Using cmdd
                    With cmdd
                        .Parameters.Add("@AcXilnexPaymentMethodID", SqlDbType.NVarChar).Value = dr("AcXilnexPaymentMethodID").ToString
                        .Parameters.Add("@AcXilnexPaymentMethodDesc", SqlDbType.NVarChar).Value = dr("AcXilnexPaymentMethodDesc").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                        ' As in every step, Stamp goes to the procedure as Int after
                        ' Convert.ToInt32, so a DBNull here throws.
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))


                        sr = New SmartAccErrMsgList
                        sr = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdd).Result
                        If sr.Count > 0 Then
                            erscMaster.Add(sr.Text)
                        End If
                    End With
                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists payment method data if any..."))
            System.Windows.Forms.Application.DoEvents()

            ' Same prune rule, keyed on AcXilnexPaymentMethodID.
            If erscMaster.Count = 0 Then
                Dim sqlClientCommand As New SmartSQLClientCommand("Select AcXilnexPaymentMethodID From AcXilnexPaymentMethod")
                Dim dt As DataTable = sqlClientCommand.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In dt.Rows

                    Dim sd As New SmartCommand("AcXilnexPaymentMethodID=@AcXilnexPaymentMethodID#s")
                    sd.SetParameter("AcXilnexPaymentMethodID", dr("AcXilnexPaymentMethodID").ToString)
                    Dim foundRows() As DataRow = dtAcXilnexPaymentMethod.Select(sd.GenerateScript(False))
                    If foundRows.Length = 0 Then
                        Dim sbCmd As New Text.StringBuilder
                        sbCmd.AppendLine("Delete AcXilnexPaymentMethod Where AcXilnexPaymentMethodID=@AcXilnexPaymentMethodID#s")
                        Dim sCmd As New SmartSQLClientCommand(sbCmd.ToString)
                        sCmd.SetParameter("AcXilnexPaymentMethodID", dr("AcXilnexPaymentMethodID").ToString)
                        sCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Last step of the run: upserts and prunes the payment method mapping table. Each row carries
    ''' an AcXilnexPaymentMethodID, an AcCompanyID and an AcPaymentCode.
    ''' </summary>
    Private Sub DoAcXilnexPaymentMethodAs(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting payment method mapping data...")
            System.Windows.Forms.Application.DoEvents()

            Dim dtAcXilnexPaymentMethodAs As DataTable = myDs.Tables.Item("AcXilnexPaymentMethodAs")
            Dim i As Integer = 0
            Dim total As Integer = dtAcXilnexPaymentMethodAs.Rows.Count
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, total)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying payment method mapping data...")
            System.Windows.Forms.Application.DoEvents()

            Dim sr As SmartAccErrMsgList

            For Each dr As DataRow In dtAcXilnexPaymentMethodAs.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                i = i + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying payment method mapping data [{0}/{1}]...", i.ToString, total.ToString))
                System.Windows.Forms.Application.DoEvents()

                Dim cmdd As New SqlClient.SqlCommand()
                cmdd.CommandType = CommandType.StoredProcedure
                cmdd.CommandText = "pfSyncAcXilnexPaymentMethodAsAddNewUpdateExists"
                cmdd.CommandTimeout = 120

                Using cmdd
                    With cmdd
                        .Parameters.Add("@AcXilnexPaymentMethodAsID", SqlDbType.NVarChar).Value = dr("AcXilnexPaymentMethodAsID").ToString
                        .Parameters.Add("@AcXilnexPaymentMethodID", SqlDbType.NVarChar).Value = dr("AcXilnexPaymentMethodID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                        ' ItemNo is sent as Int and ItemDisplaySeq as Decimal, so a display
                        ' sequence such as 1.5 keeps its fraction. Both conversions throw on
                        ' DBNull.
                        .Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(dr("ItemNo"))
                        .Parameters.Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(dr("ItemDisplaySeq"))
                        .Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = dr("AcPaymentCode").ToString
                        .Parameters.Add("@ItemRemark1", SqlDbType.NVarChar).Value = dr("ItemRemark1").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))


                        sr = New SmartAccErrMsgList
                        sr = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdd).Result
                        If sr.Count > 0 Then
                            erscMaster.Add(sr.Text)
                        End If
                    End With
                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists payment method mapping data if any..."))
            System.Windows.Forms.Application.DoEvents()

            ' Prune pass keyed on AcXilnexPaymentMethodAsID, run only if all mapping upserts
            ' succeeded.
            If erscMaster.Count = 0 Then
                Dim sqlClientCommand As New SmartSQLClientCommand("Select AcXilnexPaymentMethodAsID From AcXilnexPaymentMethodAs")
                Dim dt As DataTable = sqlClientCommand.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In dt.Rows

                    Dim sd As New SmartCommand("AcXilnexPaymentMethodAsID=@AcXilnexPaymentMethodAsID#s")
                    sd.SetParameter("AcXilnexPaymentMethodAsID", dr("AcXilnexPaymentMethodAsID").ToString)
                    Dim foundRows() As DataRow = dtAcXilnexPaymentMethodAs.Select(sd.GenerateScript(False))
                    If foundRows.Length = 0 Then
                        Dim sbCmd As New Text.StringBuilder
                        sbCmd.AppendLine("Delete AcXilnexPaymentMethodAs Where AcXilnexPaymentMethodAsID=@AcXilnexPaymentMethodAsID#s")
                        Dim sCmd As New SmartSQLClientCommand(sbCmd.ToString)
                        sCmd.SetParameter("AcXilnexPaymentMethodAsID", dr("AcXilnexPaymentMethodAsID").ToString)
                        sCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Downloads, upserts and prunes the Xilnex stock company table with its own single-result-set
    ''' query. Like DoAcXilnexStore, it does not test erscMaster first, and it returns the DataSet
    ''' through myDs, replacing whatever the caller passed in.
    ''' </summary>
    Private Sub DoAcXilnexStockCompany(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, _
                                 ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)

        Dim POSCounterUpload = SmartSQLClient.Instance.GetPOSCounterUpload()

        Dim scd As New SmartCommand("Exec pfSyncAcXilnexStockCompanySelectAll @AcLocationID#s, @AcClientSocketID#s")
        scd.SetParameter("AcLocationID", POSCounterUpload)
        scd.SetParameter("AcClientSocketID", Me.AcClientSocketID)

        Try
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' An exception from the query or from naming the table is caught below and recorded,
            ' which skips the rest of the method.
            myDs = scd.ExecuteDataSet(erscMaster)
            ' Only the first result set is named, and the lookup below depends on that name.
            myDs.Tables(0).TableName = "AcXilnexStockCompany"
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            erscMaster.Add(ex.ToString)
        End Try

        If erscMaster.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting xilnex stock data...")
            System.Windows.Forms.Application.DoEvents()

            Dim dtAcXilnexStoreLocationAs As DataTable = myDs.Tables.Item("AcXilnexStockCompany")
            Dim i As Integer = 0
            Dim total As Integer = dtAcXilnexStoreLocationAs.Rows.Count
            ' Same progress pattern: reset to 0, with one step per stock row.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, total)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock data..."))
            System.Windows.Forms.Application.DoEvents()

            Dim sr As SmartAccErrMsgList

            For Each dr As DataRow In dtAcXilnexStoreLocationAs.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                i = i + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock data [{0}/{1}]...", i.ToString, total.ToString))
                System.Windows.Forms.Application.DoEvents()

                Dim cmdd As New SqlClient.SqlCommand()
                cmdd.CommandType = CommandType.StoredProcedure
                cmdd.CommandText = "pfSyncAcXilnexStockCompanyAddNewUpdateExists"
                cmdd.CommandTimeout = 120

                Using cmdd
                    With cmdd
                        ' The item ID is a 64-bit integer sent as BigInt. A DBNull or non-numeric
                        ' value makes Convert.ToInt64 throw.
                        .Parameters.Add("@AcXilnexItemID", SqlDbType.BigInt).Value = Convert.ToInt64(dr("AcXilnexItemID"))
                        .Parameters.Add("@AcXilnexItemCode", SqlDbType.NVarChar).Value = dr("AcXilnexItemCode").ToString
                        .Parameters.Add("@XilnexUnitOfMeasurement", SqlDbType.NVarChar).Value = dr("XilnexUnitOfMeasurement").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr("Stamp"))


                        sr = New SmartAccErrMsgList
                        sr = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdd).Result
                        If sr.Count > 0 Then
                            erscMaster.Add(sr.Text)
                        End If
                    End With
                End Using
            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists store data if any..."))
            System.Windows.Forms.Application.DoEvents()

            ' Prunes local stock rows whose AcXilnexItemID is absent from the download, only after
            ' every stock upsert succeeded.
            If erscMaster.Count = 0 Then
                Dim sqlClientCommand As New SmartSQLClientCommand("Select AcXilnexItemID From AcXilnexStockCompany")
                Dim dt As DataTable = sqlClientCommand.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In dt.Rows

                    Dim sd As New SmartCommand("AcXilnexItemID=@AcXilnexItemID#s")
                    ' The local ID is turned into text before SmartCommand builds the filter that
                    ' Select runs against the downloaded rows.
                    sd.SetParameter("AcXilnexItemID", dr("AcXilnexItemID").ToString)
                    Dim foundRows() As DataRow = dtAcXilnexStoreLocationAs.Select(sd.GenerateScript(False))
                    If foundRows.Length = 0 Then
                        Dim sbCmd As New Text.StringBuilder
                        sbCmd.AppendLine("Delete AcXilnexStockCompany Where AcXilnexItemID=@AcXilnexItemID#s")
                        Dim sCmd As New SmartSQLClientCommand(sbCmd.ToString)
                        sCmd.SetParameter("AcXilnexItemID", dr("AcXilnexItemID").ToString)
                        sCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    End If
                Next
            End If
        End If
    End Sub
#End Region

End Class
