' Copies referral data and three related lookup tables into the local database, then removes local
' rows that are no longer in the download. SynchronizeData is the only public entry point. It runs
' the group, user-defined group and location-as syncs in that order, and then syncs the referral
' rows. Each step downloads rows, upserts them one at a time through a stored procedure, and then
' deletes in one batch the local rows missing from the download. One error list is passed by
' reference through every step, so any error recorded in it stops all later delete passes, while
' upserts keep running.
Imports RemObjects.SDK
Imports ROClient
Imports SmartAccLibrary
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.Utils

Public Class SyncReferral : Inherits SmartSync

#Region "Variables"

#End Region

    ''' <summary>
    ''' Stores the download mode in the inherited IsFreshDownloadAll member, set once per instance
    ''' before SynchronizeData runs.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        ' The start and end log entries carry the same label with the batch ID, so the two entries
        ' of one run can be paired in the log.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Referral Download", SyncProcessBatchID), "", "")

        ' The counter's location ID scopes the referral download below; POSReferralLocationAs
        ' reads it again for its own query.
        Dim strAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload

        ' The lookup tables are synced before the referral rows and write into the same error
        ' list, so an error in any of them also blocks the referral delete pass further down.
        POSReferralGroup(pbarMaster, eRscMaster)
        POSReferralUDGroup(pbarMaster, eRscMaster)
        POSReferralLocationAs(pbarMaster, eRscMaster)

        Dim cmmPOSDataDownload As New SmartCommand("Exec pfSyncAcReferralSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        cmmPOSDataDownload.SetParameter("AcLocationID", strAcLocationID)
        cmmPOSDataDownload.SetParameter("AcClientSocketID", AcClientSocketID)
        ' True sends IsUpdateOnly N to ask for the full referral list, and False sends Y, so in
        ' that case the result need not contain every referral.
        If FIsFreshDownloadAll = True Then
            cmmPOSDataDownload.SetParameter("IsUpdateOnly", "N")
        Else
            cmmPOSDataDownload.SetParameter("IsUpdateOnly", "Y")
        End If
        Dim dtbPOSDataDownload As DataTable = cmmPOSDataDownload.ExecuteDataTable(eRscMaster)

        ' Every table reuses the same progress bar, restarting it at 0 with that table's row count
        ' as maximum; for 250 referrals it steps from 0 to 250, one step per row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbPOSDataDownload.Rows.Count)

        For Each drRow As DataRow In dtbPOSDataDownload.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets pending window messages, such as the progress bar repaint, run between
            ' rows while this loop holds the calling thread.
            Application.DoEvents()

            ' Text columns go through ToString, so a DBNull arrives as an empty string, but
            ' CreateDate, EditDate and Stamp pass through Convert, which throws on DBNull, so
            ' those columns must always hold values.
            Using cmmData As New SqlClient.SqlCommand
                cmmData.CommandType = CommandType.StoredProcedure
                cmmData.CommandText = "pfSyncAcReferralAddNewUpdateExists"
                cmmData.CommandTimeout = 120
                cmmData.Parameters.Add("@AcReferralID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralID").ToString
                cmmData.Parameters.Add("@AcReferralDesc", SqlDbType.NVarChar).Value = drRow.Item("AcReferralDesc").ToString
                cmmData.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRow.Item("IsActive").ToString
                cmmData.Parameters.Add("@AcReferralGroupID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralGroupID").ToString
                cmmData.Parameters.Add("@AcReferralUDGroupID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralUDGroupID").ToString
                cmmData.Parameters.Add("@Address1", SqlDbType.NVarChar).Value = drRow.Item("Address1").ToString
                cmmData.Parameters.Add("@Address2", SqlDbType.NVarChar).Value = drRow.Item("Address2").ToString
                cmmData.Parameters.Add("@Address3", SqlDbType.NVarChar).Value = drRow.Item("Address3").ToString
                cmmData.Parameters.Add("@Address4", SqlDbType.NVarChar).Value = drRow.Item("Address4").ToString
                cmmData.Parameters.Add("@Tel1", SqlDbType.NVarChar).Value = drRow.Item("Tel1").ToString
                cmmData.Parameters.Add("@Tel2", SqlDbType.NVarChar).Value = drRow.Item("Tel2").ToString
                cmmData.Parameters.Add("@Fax1", SqlDbType.NVarChar).Value = drRow.Item("Fax1").ToString
                cmmData.Parameters.Add("@Fax2", SqlDbType.NVarChar).Value = drRow.Item("Fax2").ToString
                cmmData.Parameters.Add("@PostalCode", SqlDbType.NVarChar).Value = drRow.Item("PostalCode").ToString
                cmmData.Parameters.Add("@Contact1", SqlDbType.NVarChar).Value = drRow.Item("Contact1").ToString
                cmmData.Parameters.Add("@Contact2", SqlDbType.NVarChar).Value = drRow.Item("Contact2").ToString
                cmmData.Parameters.Add("@Email", SqlDbType.NVarChar).Value = drRow.Item("Email").ToString
                cmmData.Parameters.Add("@HomePage", SqlDbType.NVarChar).Value = drRow.Item("HomePage").ToString
                cmmData.Parameters.Add("@MobileNo", SqlDbType.NVarChar).Value = drRow.Item("MobileNo").ToString
                cmmData.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = drRow.Item("Notes").ToString
                cmmData.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRow.Item("CreateBy").ToString
                cmmData.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("CreateDate"))
                cmmData.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRow.Item("EditBy").ToString
                cmmData.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("EditDate"))
                cmmData.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRow.Item("Stamp"))
                Dim erscLocal As New SmartAccErrMsgList
                ' Result blocks until the call finishes, so rows are written one at a time in
                ' download order; a failed row adds its message to eRscMaster and the loop goes on
                ' to the next row.
                erscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmmData).Result
                If erscLocal.Count > 0 Then
                    eRscMaster.Add(erscLocal.Text)
                End If
            End Using
        Next

        Dim strDeleteStr As New System.Text.StringBuilder

        ' The local IDs are read after the upserts, so they include every downloaded ID plus any
        ' local-only ones, and only the local-only ones can become deletes.
        Dim cmmCurrentPOSData As New SmartSQLClientCommand("SELECT AcReferralID FROM AcReferral")
        Dim dtbCurrentPOSData As DataTable = cmmCurrentPOSData.ExecuteDataTable(eRscMaster)

        ' Deletion runs only if no error has been recorded so far. That includes errors from the
        ' three sub-syncs, because they fill the same list by reference. After a failed or partial
        ' download, the download table would lack rows that still exist on the server, and every
        ' local row missing from it would be deleted. An update-only download lacks every unchanged
        ' referral, so deletion also waits for a full download.
        If eRscMaster.Count = 0 And FIsFreshDownloadAll = True Then
            For Each drRow As DataRow In dtbCurrentPOSData.Rows
                ' This SmartCommand is never executed; it only builds a DataTable.Select filter
                ' string from the ID, used to search the downloaded table in memory.
                Dim cmmCheckData As New SmartCommand("AcReferralID = @AcReferralID#s")
                cmmCheckData.SetParameter("AcReferralID", drRow.Item("AcReferralID").ToString)
                Dim drCheckData() As DataRow = dtbPOSDataDownload.Select(cmmCheckData.GenerateScript(cmmCheckData.SQL, False))
                ' No match means the ID is absent from the download; with local IDs A, B, C and
                ' downloaded A, C, only a DELETE for B is appended.
                If drCheckData.Length = 0 Then
                    Dim cmmDeleteData As New SmartCommand("DELETE FROM AcReferral WHERE AcReferralID = @AcReferralID#s")
                    cmmDeleteData.SetParameter("AcReferralID", drRow.Item("AcReferralID").ToString)
                    ' Each DELETE is generated as SQL text from its ID and collected, not run at
                    ' once.
                    strDeleteStr.AppendLine(cmmDeleteData.GenerateScript(cmmDeleteData.SQL, False))
                End If
            Next

            ' All collected DELETE statements are sent as one batch, one per line; an empty
            ' builder means nothing to delete, and no call is made.
            If strDeleteStr.ToString <> String.Empty Then
                Dim eRscLocal As New SmartAccErrMsgList
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(strDeleteStr.ToString).Result
                If eRscLocal.Count > 0 Then
                    eRscMaster.Add(eRscLocal.Text)
                End If
            End If
        End If

        ' The end entry carries the accumulated error text, which also includes errors raised by
        ' the three lookup syncs.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Referral Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Referral Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Syncs the referral group table with the same download, upsert and delete steps as
    ''' SynchronizeData, but its query has no filter and no update-only mode, so the download is
    ''' always the whole table and its delete pass depends only on the shared error list being
    ''' empty.
    ''' </summary>
    Private Sub POSReferralGroup(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim cmmPOSDataDownload As New SmartCommand("SELECT * FROM AcReferralGroup")
        Dim dtbPOSDataDownload As DataTable = cmmPOSDataDownload.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbPOSDataDownload.Rows.Count)

        For Each drRow As DataRow In dtbPOSDataDownload.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmmData As New SqlClient.SqlCommand
                cmmData.CommandType = CommandType.StoredProcedure
                cmmData.CommandText = "pfSyncAcReferralGroupAddNewUpdateExists"
                cmmData.CommandTimeout = 120
                cmmData.Parameters.Add("@AcReferralGroupID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralGroupID").ToString
                cmmData.Parameters.Add("@AcReferralGroupDesc", SqlDbType.NVarChar).Value = drRow.Item("AcReferralGroupDesc").ToString
                cmmData.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRow.Item("IsActive").ToString
                cmmData.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRow.Item("CreateBy").ToString
                cmmData.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("CreateDate"))
                cmmData.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRow.Item("EditBy").ToString
                cmmData.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("EditDate"))
                cmmData.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRow.Item("Stamp"))

                Dim erscLocal As New SmartAccErrMsgList

                ' An error here stops this method's delete pass and every later one, because
                ' erscMaster is the caller's list and is never cleared.
                erscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmmData).Result
                If erscLocal.Count > 0 Then
                    erscMaster.Add(erscLocal.Text)
                End If
            End Using
        Next

        Dim strDeleteStr As New System.Text.StringBuilder

        Dim cmmCurrentPOSData As New SmartSQLClientCommand("SELECT AcReferralGroupID FROM AcReferralGroup")
        Dim dtbCurrentPOSData As DataTable = cmmCurrentPOSData.ExecuteDataTable(erscMaster)

        ' Only the error list gates this pass, because the unfiltered download above is always the
        ' full table.
        If erscMaster.Count = 0 Then
            For Each drRow As DataRow In dtbCurrentPOSData.Rows
                Dim cmmCheckData As New SmartCommand("AcReferralGroupID = @AcReferralGroupID#s")
                cmmCheckData.SetParameter("AcReferralGroupID", drRow.Item("AcReferralGroupID").ToString)
                Dim drCheckData() As DataRow = dtbPOSDataDownload.Select(cmmCheckData.GenerateScript(False))
                If drCheckData.Length = 0 Then
                    Dim cmmDeleteData As New SmartCommand("DELETE FROM AcReferralGroup WHERE AcReferralGroupID = @AcReferralGroupID#s")
                    cmmDeleteData.SetParameter("AcReferralGroupID", drRow.Item("AcReferralGroupID").ToString)
                    strDeleteStr.AppendLine(cmmDeleteData.GenerateScript(cmmDeleteData.SQL, False))
                End If
            Next

            If strDeleteStr.ToString <> String.Empty Then
                Dim eRscLocal As New SmartAccErrMsgList
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(strDeleteStr.ToString).Result
                If eRscLocal.Count > 0 Then
                    erscMaster.Add(eRscLocal.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as POSReferralGroup for the user-defined referral group table; it runs after the
    ''' group sync, so an error recorded there already disables this delete pass.
    ''' </summary>
    Private Sub POSReferralUDGroup(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim cmmPOSDataDownload As New SmartCommand("SELECT * FROM AcReferralUDGroup")
        Dim dtbPOSDataDownload As DataTable = cmmPOSDataDownload.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbPOSDataDownload.Rows.Count)

        For Each drRow As DataRow In dtbPOSDataDownload.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmmData As New SqlClient.SqlCommand
                cmmData.CommandType = CommandType.StoredProcedure
                cmmData.CommandText = "pfSyncAcReferralUDGroupAddNewUpdateExists"
                cmmData.CommandTimeout = 120
                cmmData.Parameters.Add("@AcReferralUDGroupID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralUDGroupID").ToString
                cmmData.Parameters.Add("@AcReferralUDGroupDesc", SqlDbType.NVarChar).Value = drRow.Item("AcReferralUDGroupDesc").ToString
                cmmData.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRow.Item("IsActive").ToString
                cmmData.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRow.Item("CreateBy").ToString
                cmmData.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("CreateDate"))
                cmmData.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRow.Item("EditBy").ToString
                cmmData.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("EditDate"))
                cmmData.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRow.Item("Stamp"))

                Dim erscLocal As New SmartAccErrMsgList

                ' Each upsert blocks on Result, as in the other loops, so progress and errors are
                ' reported in row order.
                erscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmmData).Result
                If erscLocal.Count > 0 Then
                    erscMaster.Add(erscLocal.Text)
                End If
            End Using
        Next

        Dim strDeleteStr As New System.Text.StringBuilder

        Dim cmmCurrentPOSData As New SmartSQLClientCommand("SELECT AcReferralUDGroupID FROM AcReferralUDGroup")
        Dim dtbCurrentPOSData As DataTable = cmmCurrentPOSData.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            For Each drRow As DataRow In dtbCurrentPOSData.Rows
                Dim cmmCheckData As New SmartCommand("AcReferralUDGroupID = @AcReferralUDGroupID#s")
                cmmCheckData.SetParameter("AcReferralUDGroupID", drRow.Item("AcReferralUDGroupID").ToString)
                Dim drCheckData() As DataRow = dtbPOSDataDownload.Select(cmmCheckData.GenerateScript(False))
                If drCheckData.Length = 0 Then
                    Dim cmmDeleteData As New SmartCommand("DELETE FROM AcReferralUDGroup WHERE AcReferralUDGroupID = @AcReferralUDGroupID#s")
                    cmmDeleteData.SetParameter("AcReferralUDGroupID", drRow.Item("AcReferralUDGroupID").ToString)
                    strDeleteStr.AppendLine(cmmDeleteData.GenerateScript(cmmDeleteData.SQL, False))
                End If
            Next

            If strDeleteStr.ToString <> String.Empty Then
                Dim eRscLocal As New SmartAccErrMsgList
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(strDeleteStr.ToString).Result
                If eRscLocal.Count > 0 Then
                    erscMaster.Add(eRscLocal.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Syncs the referral-to-location rows, downloading only those whose AcLocationID equals the
    ''' counter location returned by GetPOSCounterUpload.
    ''' </summary>
    Private Sub POSReferralLocationAs(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim strAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload

        Dim cmmPOSDataDownload As New SmartCommand("SELECT * FROM AcReferralLocationAs WHERE AcLocationID = @AcLocationID#s")
        cmmPOSDataDownload.SetParameter("AcLocationID", strAcLocationID)
        Dim dtbPOSDataDownload As DataTable = cmmPOSDataDownload.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbPOSDataDownload.Rows.Count)

        For Each drRow As DataRow In dtbPOSDataDownload.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmmData As New SqlClient.SqlCommand
                cmmData.CommandType = CommandType.StoredProcedure
                cmmData.CommandText = "pfSyncAcReferralLocationAsAddNewUpdateExists"
                cmmData.CommandTimeout = 120
                cmmData.Parameters.Add("@AcReferralLocationAsID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralLocationAsID").ToString
                cmmData.Parameters.Add("@AcReferralID", SqlDbType.NVarChar).Value = drRow.Item("AcReferralID").ToString
                cmmData.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = drRow.Item("AcLocationID").ToString
                cmmData.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRow.Item("IsActive").ToString
                cmmData.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRow.Item("CreateBy").ToString
                cmmData.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("CreateDate"))
                cmmData.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRow.Item("EditBy").ToString
                cmmData.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRow.Item("EditDate"))
                cmmData.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRow.Item("Stamp"))

                Dim erscLocal As New SmartAccErrMsgList
                erscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmmData).Result
                If erscLocal.Count > 0 Then
                    erscMaster.Add(erscLocal.Text)
                End If
            End Using
        Next

        Dim strDeleteStr As New System.Text.StringBuilder

        ' Local rows are read for every location, and the check below matches them against the
        ' download by AcReferralLocationAsID.
        Dim cmmCurrentPOSData As New SmartSQLClientCommand("SELECT AcReferralLocationAsID FROM AcReferralLocationAs")
        Dim dtbCurrentPOSData As DataTable = cmmCurrentPOSData.ExecuteDataTable(erscMaster)

        ' A local row that belongs to another location has no match here unless its ID also
        ' appears in this location's download, so it is deleted, and after a clean run the local
        ' table keeps only rows that match this download.
        If erscMaster.Count = 0 Then
            For Each drRow As DataRow In dtbCurrentPOSData.Rows
                Dim cmmCheckData As New SmartCommand("AcReferralLocationAsID = @AcReferralLocationAsID#s")
                cmmCheckData.SetParameter("AcReferralLocationAsID", drRow.Item("AcReferralLocationAsID").ToString)
                Dim drCheckData() As DataRow = dtbPOSDataDownload.Select(cmmCheckData.GenerateScript(False))
                If drCheckData.Length = 0 Then
                    Dim cmmDeleteData As New SmartCommand("DELETE FROM AcReferralLocationAs WHERE AcReferralLocationAsID = @AcReferralLocationAsID#s")
                    cmmDeleteData.SetParameter("AcReferralLocationAsID", drRow.Item("AcReferralLocationAsID").ToString)
                    strDeleteStr.AppendLine(cmmDeleteData.GenerateScript(cmmDeleteData.SQL, False))
                End If
            Next

            If strDeleteStr.ToString <> String.Empty Then
                Dim eRscLocal As New SmartAccErrMsgList
                ' The collected deletes run as one batch, and any error goes into the shared list,
                ' which SynchronizeData checks before its own referral delete pass.
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(strDeleteStr.ToString).Result
                If eRscLocal.Count > 0 Then
                    erscMaster.Add(eRscLocal.Text)
                End If
            End If
        End If
    End Sub

End Class
