''' <summary>
''' Copies referral data into local tables in four stages, all driven by SynchronizeData:
''' AcReferralGroup, AcReferralUDGroup, the AcReferralLocationAs rows for one location ID, and then
''' AcReferral itself. Each stage reads its source rows and sends each row to a per-table stored
''' procedure. It then reads the local IDs and deletes any whose ID is absent from the source rows.
''' All stages share one error list passed by reference, so an error recorded in an earlier stage
''' blocks the deletes of every later stage and also sets the text of the final log entry. The
''' progress bar is reset and rescaled at the start of each stage.
''' </summary>
Public Class SyncReferral
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll only changes the IsUpdateOnly flag on the referral fetch and lets its deletes
    ''' run. The group, UD group and location stages always read their source tables the same way.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the three child stages in a fixed order and then the referral stage, all on the calling
    ''' thread. Errors returned by the commands are gathered in eRscMaster and do not stop any loop.
    ''' A conversion exception on a row, such as a null date, is not caught here and ends the whole
    ''' run.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The same label with SyncProcessBatchID is written at the start and at the end, so the
        ' two log entries can be matched.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Referral Download", SyncProcessBatchID), "", "")

        ' This location ID filters the referral select below. The location stage fetches the value
        ' again for itself rather than receiving this one.
        Dim POSCounterUpload As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        ' The group, UD group and location stages write into the same eRscMaster before the
        ' referral read. Any error they record therefore prevents the referral deletes further
        ' down.
        POSReferralGroup(pbarMaster, eRscMaster)

        POSReferralUDGroup(pbarMaster, eRscMaster)

        POSReferralLocationAs(pbarMaster, eRscMaster)

        ' IsUpdateOnly is sent as "N" on a full download and as "Y" otherwise. This decides
        ' whether dt holds every referral or only the rows the procedure returns as changed.
        Dim sCmd As New SmartCommand("Exec pfSyncAcReferralSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        sCmd.SetParameter("AcLocationID", POSCounterUpload)
        sCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        If FIsFreshDownloadAll Then
            sCmd.SetParameter("IsUpdateOnly", "N")
        Else
            sCmd.SetParameter("IsUpdateOnly", "Y")
        End If
        Dim dt As DataTable = sCmd.ExecuteDataTable(eRscMaster)
        ' Each stage restarts the bar from 0. Every row then adds one, so the bar reaches
        ' dt.Rows.Count at the end of the loop; with zero rows the maximum is 0 and the loop body
        ' never runs.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the form repaint and handle input between rows, because each row blocks this
            ' thread until its command finishes.
            Application.DoEvents()

            ' A new command is built for every row, and the Using block disposes it at the end of
            ' the iteration. No parameters carry over from one row to the next.
            Dim sAddUpdScript As New SqlClient.SqlCommand

            sAddUpdScript.CommandType = CommandType.StoredProcedure
            sAddUpdScript.CommandText = "pfSyncAcReferralAddNewUpdateExists"
            ' The 120-second timeout applies to each row's call on its own, not to the whole loop.
            sAddUpdScript.CommandTimeout = 120

            Using sAddUpdScript
                With sAddUpdScript
                    ' ToString turns a DBNull column into an empty string, so null text values
                    ' reach the procedure as "" rather than as NULL.
                    .Parameters.Add("@AcReferralID", SqlDbType.NVarChar).Value = dr.Item("AcReferralID").ToString
                    .Parameters.Add("@AcReferralDesc", SqlDbType.NVarChar).Value = dr.Item("AcReferralDesc").ToString
                    .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr.Item("IsActive").ToString
                    .Parameters.Add("@AcReferralGroupID", SqlDbType.NVarChar).Value = dr.Item("AcReferralGroupID").ToString
                    .Parameters.Add("@AcReferralUDGroupID", SqlDbType.NVarChar).Value = dr.Item("AcReferralUDGroupID").ToString
                    .Parameters.Add("@Address1", SqlDbType.NVarChar).Value = dr.Item("Address1").ToString
                    .Parameters.Add("@Address2", SqlDbType.NVarChar).Value = dr.Item("Address2").ToString
                    .Parameters.Add("@Address3", SqlDbType.NVarChar).Value = dr.Item("Address3").ToString
                    .Parameters.Add("@Address4", SqlDbType.NVarChar).Value = dr.Item("Address4").ToString
                    .Parameters.Add("@Tel1", SqlDbType.NVarChar).Value = dr.Item("Tel1").ToString
                    .Parameters.Add("@Tel2", SqlDbType.NVarChar).Value = dr.Item("Tel2").ToString
                    .Parameters.Add("@Fax1", SqlDbType.NVarChar).Value = dr.Item("Fax1").ToString
                    .Parameters.Add("@Fax2", SqlDbType.NVarChar).Value = dr.Item("Fax2").ToString
                    .Parameters.Add("@PostalCode", SqlDbType.NVarChar).Value = dr.Item("PostalCode").ToString
                    .Parameters.Add("@Contact1", SqlDbType.NVarChar).Value = dr.Item("Contact1").ToString
                    .Parameters.Add("@Contact2", SqlDbType.NVarChar).Value = dr.Item("Contact2").ToString
                    .Parameters.Add("@Email", SqlDbType.NVarChar).Value = dr.Item("Email").ToString
                    .Parameters.Add("@HomePage", SqlDbType.NVarChar).Value = dr.Item("HomePage").ToString
                    .Parameters.Add("@MobileNo", SqlDbType.NVarChar).Value = dr.Item("MobileNo").ToString
                    .Parameters.Add("@Notes", SqlDbType.NVarChar).Value = dr.Item("Notes").ToString
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    ' Convert.ToDateTime throws InvalidCastException on DBNull. A null CreateDate
                    ' or EditDate therefore raises an exception instead of adding an entry to
                    ' eRscMaster. Stamp behaves the same way through Convert.ToInt32.
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                    Dim eAddUpd As New SmartAccErrMsgList
                    ' .Result blocks until the command completes. The returned list replaces the
                    ' empty one created on the line above.
                    eAddUpd = SmartSQLClient.Instance.ExecuteNonQueryAsync(sAddUpdScript).Result
                    ' Only a row that fails adds text, and the loop goes on with the next row. One
                    ' bad row does not stop the others from being written.
                    If eAddUpd.Count > 0 Then
                        eRscMaster.Add(eAddUpd.Text)
                    End If
                End With
            End Using
        Next

        'delete
        Dim DelAcReferral As New System.Text.StringBuilder

        ' Reads every local referral ID so each one can be compared with the IDs in dt.
        Dim sCmdTarget As New SmartSQLClientCommand("SELECT AcReferralID FROM AcReferral")
        Dim dtTarget As DataTable = sCmdTarget.ExecuteDataTable(eRscMaster)
        ' Deletes run only when the list holds no error at all, including errors from the earlier
        ' stages and from the two reads above, and only on a full download, since an update-only
        ' dt lacks every unchanged referral.
        If eRscMaster.Count = 0 And FIsFreshDownloadAll Then
            For Each drTarget As DataRow In dtTarget.Rows
                Dim sCmd1 As New SmartCommand("AcReferralID = @AcReferralID#s")
                sCmd1.SetParameter("AcReferralID", drTarget.Item("AcReferralID").ToString)
                ' The generated text is a DataTable filter with the ID written in as a literal,
                ' and Select finds dt rows with that ID. For example, local IDs A, B and C checked
                ' against a dt holding A and C give zero matches only for B. So exactly one DELETE
                ' is queued, for B.
                If dt.Select(sCmd1.GenerateScript(sCmd1.SQL, False)).Length = 0 Then
                    Dim sCmd2 As New SmartCommand("DELETE FROM AcReferral WHERE AcReferralID = @AcReferralID#s")
                    sCmd2.SetParameter("AcReferralID", drTarget.Item("AcReferralID").ToString)
                    ' Statements are collected one per line and sent later as a single batch, not
                    ' one call per ID.
                    DelAcReferral.AppendLine(sCmd2.GenerateScript(sCmd2.SQL, False))
                End If
            Next

            ' An empty builder means every local ID was found in dt, so no delete command is sent.
            If DelAcReferral.ToString <> String.Empty Then
                Dim eDel As New SmartAccErrMsgList
                ' The whole batch goes in one call, so a failure is reported once for the batch,
                ' not for each ID.
                eDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(DelAcReferral.ToString).Result
                If eDel.Count > 0 Then
                    eRscMaster.Add(eDel.Text)
                End If
            End If

        End If

        ' The end entry carries the full error text, which covers all four stages because they
        ' share eRscMaster.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Referral Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Referral Download", SyncProcessBatchID), "", "")
        End If

    End Sub

    ''' <summary>
    ''' Follows the same read, send and delete pattern for AcReferralGroup, reading every source row
    ''' with no filter. Unlike the referral stage, its deletes depend only on erscMaster being empty
    ''' and do not check the download flag.
    ''' </summary>
    Private Sub POSReferralGroup(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sCmd As New SmartCommand("SELECT * FROM AcReferralGroup")
        Dim dt As DataTable = sCmd.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sAddUpdScript As New SqlClient.SqlCommand

            sAddUpdScript.CommandType = CommandType.StoredProcedure
            sAddUpdScript.CommandText = "pfSyncAcReferralGroupAddNewUpdateExists"
            sAddUpdScript.CommandTimeout = 120

            Using sAddUpdScript
                With sAddUpdScript
                    .Parameters.Add("@AcReferralGroupID", SqlDbType.NVarChar).Value = dr.Item("AcReferralGroupID").ToString
                    .Parameters.Add("@AcReferralGroupDesc", SqlDbType.NVarChar).Value = dr.Item("AcReferralGroupDesc").ToString
                    .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr.Item("IsActive").ToString
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                    Dim eAddUpd As New SmartAccErrMsgList
                    eAddUpd = SmartSQLClient.Instance.ExecuteNonQueryAsync(sAddUpdScript).Result
                    If eAddUpd.Count > 0 Then
                        erscMaster.Add(eAddUpd.Text)
                    End If
                End With
            End Using
        Next

        'delete
        Dim DelAcReferral As New System.Text.StringBuilder

        ' Local group IDs are compared against the rows already held in dt; the source is not read
        ' a second time.
        Dim sCmdTarget As New SmartSQLClientCommand("SELECT AcReferralGroupID FROM AcReferralGroup")
        Dim dtTarget As DataTable = sCmdTarget.ExecuteDataTable(erscMaster)
        ' erscMaster comes from the caller, so an entry already in it blocks these deletes too.
        ' With no errors and an empty dt, every local group row is queued for deletion.
        If erscMaster.Count = 0 Then
            For Each drTarget As DataRow In dtTarget.Rows
                Dim sCmd1 As New SmartCommand("AcReferralGroupID = @AcReferralGroupID#s")
                sCmd1.SetParameter("AcReferralGroupID", drTarget.Item("AcReferralGroupID").ToString)
                ' Matches by AcReferralGroupID in the same way as the referral stage. Only IDs
                ' that find no row in dt move on to the DELETE.
                If dt.Select(sCmd1.GenerateScript(False)).Length = 0 Then
                    Dim sCmd2 As New SmartCommand("DELETE FROM AcReferralGroup WHERE AcReferralGroupID = @AcReferralGroupID#s")
                    sCmd2.SetParameter("AcReferralGroupID", drTarget.Item("AcReferralGroupID").ToString)
                    DelAcReferral.AppendLine(sCmd2.GenerateScript(sCmd2.SQL, False))
                End If
            Next

            If DelAcReferral.ToString <> String.Empty Then
                Dim eDel As New SmartAccErrMsgList
                ' All queued group deletes run in one call, and any error from it joins the shared
                ' list that the later stages check.
                eDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(DelAcReferral.ToString).Result
                If eDel.Count > 0 Then
                    erscMaster.Add(eDel.Text)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs after the group stage with the same list. An error recorded there, including one from a
    ''' group delete, skips the deletes here while the upserts still run.
    ''' </summary>
    Private Sub POSReferralUDGroup(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sCmd As New SmartCommand("SELECT * FROM AcReferralUDGroup")
        Dim dt As DataTable = sCmd.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sAddUpdScript As New SqlClient.SqlCommand

            sAddUpdScript.CommandType = CommandType.StoredProcedure
            sAddUpdScript.CommandText = "pfSyncAcReferralUDGroupAddNewUpdateExists"
            sAddUpdScript.CommandTimeout = 120

            Using sAddUpdScript
                With sAddUpdScript
                    ' As in the other stages, text columns pass through ToString and the date and
                    ' Stamp columns through Convert.
                    .Parameters.Add("@AcReferralUDGroupID", SqlDbType.NVarChar).Value = dr.Item("AcReferralUDGroupID").ToString
                    .Parameters.Add("@AcReferralUDGroupDesc", SqlDbType.NVarChar).Value = dr.Item("AcReferralUDGroupDesc").ToString
                    .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr.Item("IsActive").ToString
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                    Dim eAddUpd As New SmartAccErrMsgList
                    eAddUpd = SmartSQLClient.Instance.ExecuteNonQueryAsync(sAddUpdScript).Result
                    If eAddUpd.Count > 0 Then
                        erscMaster.Add(eAddUpd.Text)
                    End If
                End With
            End Using
        Next

        'delete
        Dim DelAcReferral As New System.Text.StringBuilder

        Dim sCmdTarget As New SmartSQLClientCommand("SELECT AcReferralUDGroupID FROM AcReferralUDGroup")
        Dim dtTarget As DataTable = sCmdTarget.ExecuteDataTable(erscMaster)
        ' The deletes run only when neither this stage nor any stage before it has recorded an
        ' error.
        If erscMaster.Count = 0 Then
            For Each drTarget As DataRow In dtTarget.Rows
                Dim sCmd1 As New SmartCommand("AcReferralUDGroupID = @AcReferralUDGroupID#s")
                sCmd1.SetParameter("AcReferralUDGroupID", drTarget.Item("AcReferralUDGroupID").ToString)
                ' An ID not found in dt is queued for deletion. An empty dt read without error
                ' therefore queues every local UD group row.
                If dt.Select(sCmd1.GenerateScript(False)).Length = 0 Then
                    Dim sCmd2 As New SmartCommand("DELETE FROM AcReferralUDGroup WHERE AcReferralUDGroupID = @AcReferralUDGroupID#s")
                    sCmd2.SetParameter("AcReferralUDGroupID", drTarget.Item("AcReferralUDGroupID").ToString)
                    DelAcReferral.AppendLine(sCmd2.GenerateScript(sCmd2.SQL, False))
                End If
            Next

            If DelAcReferral.ToString <> String.Empty Then
                Dim eDel As New SmartAccErrMsgList
                ' The queued UD group deletes go in one call; a reported failure is added to
                ' erscMaster and later blocks the referral deletes.
                eDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(DelAcReferral.ToString).Result
                If eDel.Count > 0 Then
                    erscMaster.Add(eDel.Text)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the group stages, only the source rows for the location ID from GetPOSCounterUpload
    ''' are read.
    ''' </summary>
    Private Sub POSReferralLocationAs(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim POSCounterUpload As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        ' The location filter applies to this source read only. The local read further down is not
        ' filtered.
        Dim sCmd As New SmartCommand("SELECT * FROM AcReferralLocationAs WHERE AcLocationID = @AcLocationID#s")
        sCmd.SetParameter("AcLocationID", POSCounterUpload)
        Dim dt As DataTable = sCmd.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        ' Each row keeps its own AcLocationID value from the source when it is sent to the
        ' procedure.
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sAddUpdScript As New SqlClient.SqlCommand

            sAddUpdScript.CommandType = CommandType.StoredProcedure
            sAddUpdScript.CommandText = "pfSyncAcReferralLocationAsAddNewUpdateExists"
            sAddUpdScript.CommandTimeout = 120

            Using sAddUpdScript
                With sAddUpdScript
                    .Parameters.Add("@AcReferralLocationAsID", SqlDbType.NVarChar).Value = dr.Item("AcReferralLocationAsID").ToString
                    .Parameters.Add("@AcReferralID", SqlDbType.NVarChar).Value = dr.Item("AcReferralID").ToString
                    .Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr.Item("AcLocationID").ToString
                    .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr.Item("IsActive").ToString
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                    Dim eAddUpd As New SmartAccErrMsgList
                    eAddUpd = SmartSQLClient.Instance.ExecuteNonQueryAsync(sAddUpdScript).Result
                    If eAddUpd.Count > 0 Then
                        erscMaster.Add(eAddUpd.Text)
                    End If
                End With
            End Using
        Next

        'delete
        Dim DelAcReferralLocationAs As New System.Text.StringBuilder

        ' Matching is by AcReferralLocationAsID.
        Dim sCmdTarget As New SmartSQLClientCommand("SELECT AcReferralLocationAsID FROM AcReferralLocationAs")
        ' dtTarget holds local rows for every location, while dt holds only this location's rows.
        ' So a local row under any other location ID has no match in dt.
        Dim dtTarget As DataTable = sCmdTarget.ExecuteDataTable(erscMaster)
        ' When no error is recorded, those other-location rows are queued for deletion along with
        ' this location's stale rows.
        If erscMaster.Count = 0 Then
            For Each drTarget As DataRow In dtTarget.Rows
                Dim sCmd1 As New SmartCommand("AcReferralLocationAsID = @AcReferralLocationAsID#s")
                sCmd1.SetParameter("AcReferralLocationAsID", drTarget.Item("AcReferralLocationAsID").ToString)
                ' For example, local rows X (this location) and Y (another location) checked
                ' against a dt holding only X leave Y unmatched. So one DELETE is queued, for Y.
                If dt.Select(sCmd1.GenerateScript(False)).Length = 0 Then
                    ' One DELETE is queued per local row missing from dt.
                    Dim sCmd2 As New SmartCommand("DELETE FROM AcReferralLocationAs WHERE AcReferralLocationAsID = @AcReferralLocationAsID#s")
                    sCmd2.SetParameter("AcReferralLocationAsID", drTarget.Item("AcReferralLocationAsID").ToString)
                    DelAcReferralLocationAs.AppendLine(sCmd2.GenerateScript(sCmd2.SQL, False))
                End If
            Next

            ' No command is sent when every local ID was matched.
            If DelAcReferralLocationAs.ToString <> String.Empty Then
                Dim eDel As New SmartAccErrMsgList
                ' The batch runs as one call, and a failure is added to the shared list. Because
                ' this stage runs before the referral stage, that error also keeps the referral
                ' deletes from running.
                eDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(DelAcReferralLocationAs.ToString).Result
                If eDel.Count > 0 Then
                    erscMaster.Add(eDel.Text)
                End If
            End If
        End If

    End Sub


End Class
