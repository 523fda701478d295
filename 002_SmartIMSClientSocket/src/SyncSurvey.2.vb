''' <summary>
''' Downloads survey master data for this point-of-sale site and removes local rows whose IDs were
''' not in what was fetched (campaigns only on a full download). Every step adds its failures to
''' one shared error list and carries on, so one bad row doesn't stop the rest.
''' </summary>
Public Class SyncSurvey
    Inherits SmartSync

#Region "Constructor"
    ''' <summary>
    ''' Keeps the caller's choice between a full download and an update-only fetch. SynchronizeData
    ''' reads it twice: once for the campaign procedure's IsUpdateOnly argument, and once to decide
    ''' whether the campaign deletion pass may run.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        MyBase.New()

        Me.IsFreshDownloadAll = DownloadAll
    End Sub
#End Region

#Region "Function & Sub"
    ''' <summary>
    ''' Runs the four steps in a fixed order and passes the same eRscMaster to each. Every deletion
    ''' pass first checks that this list is still empty. So an error in an earlier step, such as one
    ''' failed question row, also stops the template, location-link and campaign deletions that
    ''' follow, while their upserts still run. Row failures the SQL client reports are only
    ''' collected, never thrown, and they reach the log in the final entry.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start and end entries use the same label and batch ID, so the two lines of one run
        ' can be paired in the log.
        SmartFileLogger.Instance.WriteToLog("Start", $"{"Survey Download"} ({SyncProcessBatchID})", "", "")

        ' This value is sent as the AcLocationID of the campaign fetch.
        ' POSSurveyCampaignLocationAs reads it again for its own location filter.
        Dim PosCounterUpload = SmartSQLClient.Instance.GetPOSCounterUpload

        ' The campaign window runs from one month before today to two months after it, with the
        ' time of day dropped. AddMonths clamps to the month's last day, so a run on day 31 whose
        ' previous month has 30 days starts the window on day 30.
        Dim SurveyStartDate As Date = Now.Date.AddMonths(-1)
        Dim SurveyEndDate As Date = Now.Date.AddMonths(2)

        ' Questions and templates are written before campaigns because campaign rows carry an
        ' AcSurveyTemplateMID and template details carry an AcSurveyQuestionID.
        POSSurveyQuestion(pbarMaster, eRscMaster)

        POSSurveyTemplateM(pbarMaster, eRscMaster)

        POSSurveyCampaignLocationAs(pbarMaster, eRscMaster)

        ' Unlike the other steps, campaigns come from a stored procedure filtered by location,
        ' date window and client socket. The fetched table can therefore be a subset of all
        ' campaigns even on a full download.
        Dim scms As New SmartCommand("Exec pfSyncAcSurveyCampaignSelect @AcLocationID#s, @DateStart#d, @DateEnd#d, @AcClientSocketID#s, @IsUpdateOnly#s")
        scms.SetParameter("AcLocationID", PosCounterUpload)
        scms.SetParameter("DateStart", SurveyStartDate)
        scms.SetParameter("DateEnd", SurveyEndDate)
        scms.SetParameter("AcClientSocketID", AcClientSocketID)
        ' The constructor flag becomes the procedure's IsUpdateOnly argument: N on a full
        ' download, Y otherwise.
        If FIsFreshDownloadAll = True Then
            scms.SetParameter("IsUpdateOnly", "N")
        Else
            scms.SetParameter("IsUpdateOnly", "Y")
        End If
        ' An error from this fetch lands in eRscMaster, and a non-empty list also blocks the
        ' campaign deletion pass below.
        Dim dtms As DataTable = scms.ExecuteDataTable(eRscMaster)

        ' The bar restarts for each table. Position goes back to 0 and Maximum becomes this
        ' table's row count, so 25 campaigns move the bar from 1 to 25, one step per row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtms.Rows.Count)

        Dim rowms As DataRow
        For Each rowms In dtms.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the form repaint and handle input between rows, because the whole loop
            ' runs on the calling thread.
            Application.DoEvents()

            Dim ers As SmartAccErrMsgList

            ' Each fetched campaign gets its own stored-procedure call carrying every column, with
            ' up to 120 seconds allowed for that one call.
            Dim scm As New SqlClient.SqlCommand
            scm.CommandType = System.Data.CommandType.StoredProcedure
            scm.CommandText = "pfSyncAcSurveyCampaignAddNewUpdateExists"
            scm.CommandTimeout = 120
            ' Using disposes the command after each row, even when one of the Convert calls below
            ' throws.
            Using scm
                scm.Parameters.Add("@AcSurveyCampaignID", SqlDbType.NVarChar).Value = rowms("AcSurveyCampaignID").ToString()
                scm.Parameters.Add("@AcSurveyCampaignDesc", SqlDbType.NVarChar).Value = rowms("AcSurveyCampaignDesc").ToString()
                scm.Parameters.Add("@AcSurveyTemplateMID", SqlDbType.NVarChar).Value = rowms("AcSurveyTemplateMID").ToString()
                ' The date and Stamp columns go through Convert, which throws on DBNull. That
                ' exception isn't caught in this method, so such a row ends the whole sync instead
                ' of being added to the error list.
                scm.Parameters.Add("@SurveyStartDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowms("SurveyStartDate"))
                scm.Parameters.Add("@SurveyEndDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowms("SurveyEndDate"))
                scm.Parameters.Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = rowms("IsPOSCanDownload").ToString()
                scm.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowms("AcCompanyID").ToString()
                scm.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = rowms("CreateBy").ToString()
                scm.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowms("CreateDate"))
                scm.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = rowms("EditBy").ToString()
                scm.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowms("EditDate"))
                scm.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowms("Stamp"))
                ers = New SmartAccErrMsgList
                ' Result blocks until the call finishes, so rows are written strictly one after
                ' another. Only the error text is copied into eRscMaster, not the entries of the
                ' returned list.
                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(scm).Result
                If ers.Count > 0 Then eRscMaster.Add(ers.Text)
            End Using
        Next

        ' sbScriptDel collects one DELETE statement per local campaign ID missing from dtms, so
        ' all of them can be sent as a single batch.
        Dim sbScriptDel As New System.Text.StringBuilder
        ' Every local campaign ID is listed, with no location or date filter. On a full download,
        ' a local campaign outside the fetch's location or date window is therefore missing from
        ' dtms and gets deleted.
        Dim cmDel As New SmartSQLClientCommand("SELECT AcSurveyCampaignID FROM AcSurveyCampaign")
        Dim dtDel As DataTable = cmDel.ExecuteDataTable(eRscMaster)

        ' Deletion is decided by comparing local IDs with the fetched table, so it runs only on a
        ' full download: an update-only fetch lacks every unchanged campaign. After any error
        ' recorded so far, that table may be incomplete and could wrongly condemn rows, so the
        ' whole pass is skipped.
        If eRscMaster.Count = 0 And FIsFreshDownloadAll = True Then
            For Each rowDel As DataRow In dtDel.Rows
                ' Builds a DataTable.Select filter on this ID; no matching rows means the fetched
                ' table lacks the campaign. For example, with local IDs A, B and C and fetched
                ' rows A and C, only B gets a DELETE.
                Dim sc As New SmartCommand("AcSurveyCampaignID = @AcSurveyCampaignID#s")
                sc.SetParameter("AcSurveyCampaignID", rowDel("AcSurveyCampaignID").ToString())
                Dim selRows() As DataRow = dtms.Select(sc.GenerateScript(sc.SQL, False))
                If selRows.Length = 0 Then
                    Dim scmDel As New SmartCommand("DELETE FROM AcSurveyCampaign WHERE AcSurveyCampaignID = @AcSurveyCampaignID#s")
                    scmDel.SetParameter("AcSurveyCampaignID", rowDel("AcSurveyCampaignID").ToString())

                    sbScriptDel.AppendLine(scmDel.GenerateScript(scmDel.SQL, False))
                End If
            Next

            ' The batch is sent only when at least one local ID was missing; an empty builder
            ' means every local campaign was found in the fetch.
            If sbScriptDel.ToString <> String.Empty Then
                Dim ers As New SmartAccErrMsgList

                ' All the deletions go in one call, so a failure is recorded once with that call's
                ' error text rather than once per ID.
                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbScriptDel.ToString).Result
                If ers.Count > 0 Then eRscMaster.Add(ers.Text)
            End If
        End If

        ' The end entry carries the error text collected by every step of the run, not only by the
        ' campaign step.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"Survey Download"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog($"End", $"{"Survey Download"} ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Upserts every question, then prunes local questions missing from the fetch together with
    ''' their answers, then upserts every answer. Because pruning sits between the two loops, the
    ''' question-row errors from the first loop can block it, but answer errors cannot. Answers
    ''' whose question was kept are not compared by ID, so this method doesn't prune them.
    ''' </summary>
    Private Sub POSSurveyQuestion(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        ' All questions are read with no filter, so this table is the full set that the deletion
        ' below compares against.
        Dim cm1 As New SmartCommand("SELECT * FROM AcSurveyQuestion")
        Dim dt1 As DataTable = cm1.ExecuteDataTable(erscMaster)

        ' This restarts the bar for the question table; the answer loop later restarts it again.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt1.Rows.Count)

        For Each row1 As DataRow In dt1.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim ers As SmartAccErrMsgList

            Dim cm As New SqlClient.SqlCommand
            cm.CommandType = System.Data.CommandType.StoredProcedure
            cm.CommandText = "pfSyncAcSurveyQuestionAddNewUpdateExists"
            cm.CommandTimeout = 120
            Using cm
                cm.Parameters.Add("@AcSurveyQuestionID", SqlDbType.NVarChar).Value = row1("AcSurveyQuestionID").ToString()
                cm.Parameters.Add("@AcSurveyQuestionDesc", SqlDbType.NVarChar).Value = row1("AcSurveyQuestionDesc").ToString()
                cm.Parameters.Add("@SurveyQuestion", SqlDbType.NVarChar).Value = row1("SurveyQuestion").ToString()
                cm.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = row1("IsActive").ToString()
                cm.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row1("CreateBy").ToString()
                cm.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row1("CreateDate"))
                cm.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row1("EditBy").ToString()
                cm.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row1("EditDate"))
                cm.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row1("Stamp"))
                ers = New SmartAccErrMsgList
                ' A failed row is recorded and the loop continues. Since erscMaster is shared,
                ' that entry also skips the deletion below and every later deletion pass in
                ' SynchronizeData.
                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(cm).Result
                If ers.Count > 0 Then erscMaster.Add(ers.Text)
            End Using
        Next

        ' Same pattern as the campaign pass: collect one script per local ID missing from dt1,
        ' then send them all together.
        Dim sbScriptDel As New System.Text.StringBuilder
        Dim cmDel As New SmartSQLClientCommand("SELECT AcSurveyQuestionID FROM AcSurveyQuestion")
        Dim dtDel As DataTable = cmDel.ExecuteDataTable(erscMaster)

        ' The check counts every error in the list, including any the caller's list already held
        ' on entry, not just this method's own.
        If erscMaster.Count = 0 Then
            For Each rowDel As DataRow In dtDel.Rows
                Dim sc As New SmartCommand("AcSurveyQuestionID = @AcSurveyQuestionID#s")
                sc.SetParameter("AcSurveyQuestionID", rowDel("AcSurveyQuestionID").ToString())
                ' For example, local questions Q1 and Q2 with only Q1 fetched give an empty
                ' selection for Q2, so Q2 is scheduled for deletion.
                Dim selRows() As DataRow = dt1.Select(sc.GenerateScript(False))
                If selRows.Length = 0 Then
                    ' Each missing question yields two statements that share one parameter: the
                    ' question row itself, and every answer under that question ID.
                    Dim sb As New System.Text.StringBuilder
                    With sb
                        .AppendLine("DELETE FROM AcSurveyQuestion WHERE AcSurveyQuestionID = @AcSurveyQuestionID#s")
                        .AppendLine("")
                        .AppendLine("DELETE FROM AcSurveyAnswer WHERE AcSurveyQuestionID = @AcSurveyQuestionID#s")
                    End With
                    Dim scmDel As New SmartCommand(sb.ToString())
                    scmDel.SetParameter("AcSurveyQuestionID", rowDel("AcSurveyQuestionID").ToString())

                    sbScriptDel.AppendLine(scmDel.GenerateScript(scmDel.SQL, False))
                End If
            Next

            If sbScriptDel.ToString <> String.Empty Then
                Dim ers As New SmartAccErrMsgList

                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbScriptDel.ToString).Result
                If ers.Count > 0 Then erscMaster.Add(ers.Text)
            End If
        End If

        ' Answers have no deletion pass of their own. A local answer absent from the fetch stays
        ' unless its question was removed above.
        Dim cm2 As New SmartCommand("SELECT * FROM AcSurveyAnswer")
        Dim dt2 As DataTable = cm2.ExecuteDataTable(erscMaster)

        ' The bar is reset for the answer table, so it runs through twice during this method.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)

        For Each row2 As DataRow In dt2.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cm As New SqlClient.SqlCommand
            cm.CommandType = System.Data.CommandType.StoredProcedure
            cm.CommandText = "pfSyncAcSurveyAnswerAddNewUpdateExists"
            cm.CommandTimeout = 120
            Using cm
                cm.Parameters.Add("@AcSurveyAnswerID", SqlDbType.NVarChar).Value = row2("AcSurveyAnswerID").ToString()
                cm.Parameters.Add("@AcSurveyQuestionID", SqlDbType.NVarChar).Value = row2("AcSurveyQuestionID").ToString()
                cm.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(row2("ItemNo"))
                cm.Parameters.Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(row2("ItemDisplaySeq"))
                cm.Parameters.Add("@SurveyAnswer", SqlDbType.NVarChar).Value = row2("SurveyAnswer").ToString()
                cm.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row2("CreateBy").ToString()
                cm.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row2("CreateDate"))
                cm.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row2("EditBy").ToString()
                cm.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row2("EditDate"))
                cm.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row2("Stamp"))
                Dim ersAs As New SmartAccErrMsgList
                ' Errors raised here come after this method's pruning. They don't undo it, but
                ' they do block the deletion passes of the later steps.
                ersAs = SmartSQLClient.Instance.ExecuteNonQueryAsync(cm).Result
                If ersAs.Count > 0 Then erscMaster.Add(ersAs.Text)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Has the same shape as POSSurveyQuestion, applied to template headers and details: upsert the
    ''' headers, prune missing headers with their details, then upsert the details. Detail rows
    ''' reference questions by AcSurveyQuestionID, which is why SynchronizeData runs the question
    ''' step first.
    ''' </summary>
    Private Sub POSSurveyTemplateM(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        ' All headers are read with no filter, so this table is the full set used for the deletion
        ' comparison.
        Dim cm1 As New SmartCommand("SELECT * FROM AcSurveyTemplateM")
        Dim dt1 As DataTable = cm1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt1.Rows.Count)

        For Each row1 As DataRow In dt1.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim ers As SmartAccErrMsgList

            Dim cm As New SqlClient.SqlCommand
            cm.CommandType = System.Data.CommandType.StoredProcedure
            cm.CommandText = "pfSyncAcSurveyTemplateMAddNewUpdateExists"
            cm.CommandTimeout = 120
            Using cm
                cm.Parameters.Add("@AcSurveyTemplateMID", SqlDbType.NVarChar).Value = row1("AcSurveyTemplateMID").ToString()
                cm.Parameters.Add("@AcSurveyTemplateMDesc", SqlDbType.NVarChar).Value = row1("AcSurveyTemplateMDesc").ToString()
                cm.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = row1("IsActive").ToString()
                cm.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row1("CreateBy").ToString()
                cm.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row1("CreateDate"))
                cm.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row1("EditBy").ToString()
                cm.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row1("EditDate"))
                cm.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row1("Stamp"))
                ers = New SmartAccErrMsgList
                ' Each header is written by its own blocking call; a failure is added as text and
                ' the next header still runs.
                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(cm).Result
                If ers.Count > 0 Then erscMaster.Add(ers.Text)
            End Using
        Next

        Dim sbScriptDel As New System.Text.StringBuilder
        Dim cmDel As New SmartSQLClientCommand("SELECT AcSurveyTemplateMID FROM AcSurveyTemplateM")
        Dim dtDel As DataTable = cmDel.ExecuteDataTable(erscMaster)

        ' This pass is skipped when any error is already listed, which includes failures from the
        ' question step.
        If erscMaster.Count = 0 Then
            For Each rowDel As DataRow In dtDel.Rows
                Dim sc As New SmartCommand("AcSurveyTemplateMID = @AcSurveyTemplateMID#s")
                sc.SetParameter("AcSurveyTemplateMID", rowDel("AcSurveyTemplateMID").ToString())
                ' A header ID missing from dt1 produces an empty selection and is scheduled for
                ' removal.
                Dim selRows() As DataRow = dt1.Select(sc.GenerateScript(False))
                If selRows.Length = 0 Then
                    ' The header and all its detail rows are deleted together under one parameter,
                    ' so no detail is left pointing at a removed header.
                    Dim sb As New System.Text.StringBuilder
                    With sb
                        .AppendLine("DELETE FROM AcSurveyTemplateM WHERE AcSurveyTemplateMID = @AcSurveyTemplateMID#s")
                        .AppendLine("")
                        .AppendLine("DELETE FROM AcSurveyTemplateD WHERE AcSurveyTemplateMID = @AcSurveyTemplateMID#s")
                    End With
                    Dim scmDel As New SmartCommand(sb.ToString())
                    scmDel.SetParameter("AcSurveyTemplateMID", rowDel("AcSurveyTemplateMID").ToString())

                    sbScriptDel.AppendLine(scmDel.GenerateScript(scmDel.SQL, False))
                End If
            Next

            If sbScriptDel.ToString <> String.Empty Then
                Dim ers As New SmartAccErrMsgList

                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbScriptDel.ToString).Result
                If ers.Count > 0 Then erscMaster.Add(ers.Text)
            End If
        End If

        ' Details are not pruned by their own IDs; a local detail row goes away only when its
        ' header is deleted above.
        Dim cm2 As New SmartCommand("SELECT * FROM AcSurveyTemplateD")
        Dim dt2 As DataTable = cm2.ExecuteDataTable(erscMaster)
        ' The bar restarts for the detail table.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)

        For Each row2 As DataRow In dt2.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cm As New SqlClient.SqlCommand
            cm.CommandType = System.Data.CommandType.StoredProcedure
            cm.CommandText = "pfSyncAcSurveyTemplateDAddNewUpdateExists"
            cm.CommandTimeout = 120
            Using cm
                cm.Parameters.Add("@AcSurveyTemplateDID", SqlDbType.NVarChar).Value = row2("AcSurveyTemplateDID").ToString()
                cm.Parameters.Add("@AcSurveyTemplateMID", SqlDbType.NVarChar).Value = row2("AcSurveyTemplateMID").ToString()
                cm.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(row2("ItemNo"))
                cm.Parameters.Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(row2("ItemDisplaySeq"))
                ' A detail's question ID refers to a question synced by POSSurveyQuestion in the
                ' same run.
                cm.Parameters.Add("@AcSurveyQuestionID", SqlDbType.NVarChar).Value = row2("AcSurveyQuestionID").ToString()
                cm.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row2("CreateBy").ToString()
                cm.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row2("CreateDate"))
                cm.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row2("EditBy").ToString()
                cm.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row2("EditDate"))
                cm.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row2("Stamp"))
                Dim ersDt As New SmartAccErrMsgList
                ' The detail's error text goes into the shared list and blocks the location-link
                ' and campaign deletion passes.
                ersDt = SmartSQLClient.Instance.ExecuteNonQueryAsync(cm).Result
                If ersDt.Count > 0 Then erscMaster.Add(ersDt.Text)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Syncs only the campaign-to-location links for this site. It upserts each fetched link, then
    ''' deletes local links whose ID is not among them.
    ''' </summary>
    Private Sub POSSurveyCampaignLocationAs(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim pPOSCounterUpload = SmartSQLClient.Instance.GetPOSCounterUpload

        ' The filter restricts the fetched table to this site's links, and the deletion below
        ' compares every local link against that subset.
        Dim cm As New SmartCommand("SELECT * FROM AcSurveyCampaignLocationAs WHERE AcLocationID = @AcLocationID#s")
        cm.SetParameter("AcLocationID", pPOSCounterUpload)
        Dim dt As DataTable = cm.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each row As DataRow In dt.Rows
            ' The bar covers only this site's link rows.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim ers As SmartAccErrMsgList

            Dim cmExec As New SqlClient.SqlCommand
            cmExec.CommandType = System.Data.CommandType.StoredProcedure
            cmExec.CommandText = "pfSyncAcSurveyCampaignLocationAsAddNewUpdateExists"
            cmExec.CommandTimeout = 120
            Using cmExec
                cmExec.Parameters.Add("@AcSurveyCampaignLocationAsID", SqlDbType.NVarChar).Value = row("AcSurveyCampaignLocationAsID").ToString()
                cmExec.Parameters.Add("@AcSurveyCampaignID", SqlDbType.NVarChar).Value = row("AcSurveyCampaignID").ToString()
                cmExec.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = row("AcLocationID").ToString()
                cmExec.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = row("IsActive").ToString()
                cmExec.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy").ToString()
                cmExec.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row("CreateDate"))
                cmExec.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy").ToString()
                cmExec.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row("EditDate"))
                cmExec.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row("Stamp"))
                ers = New SmartAccErrMsgList
                ' One blocking call per link; failed rows are reported as text and the loop goes
                ' on.
                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmExec).Result
                If ers.Count > 0 Then erscMaster.Add(ers.Text)
            End Using
        Next

        Dim sbScriptDel As New System.Text.StringBuilder
        ' Local rows are matched on AcSurveyCampaignLocationAsID. Rows for any other location are
        ' always deleted.
        Dim cmDel As New SmartSQLClientCommand("SELECT AcSurveyCampaignLocationAsID FROM AcSurveyCampaignLocationAs")
        Dim dtDel As DataTable = cmDel.ExecuteDataTable(erscMaster)

        ' Any error from the earlier steps or from this method's upserts leaves every local link
        ' in place.
        If erscMaster.Count = 0 Then
            For Each rowDel As DataRow In dtDel.Rows
                Dim sc As New SmartCommand("AcSurveyCampaignLocationAsID = @AcSurveyCampaignLocationAsID#s")
                sc.SetParameter("AcSurveyCampaignLocationAsID", rowDel("AcSurveyCampaignLocationAsID").ToString())
                ' For example, local links L1 for this location and L2 for another, with only L1
                ' fetched: L2 selects nothing and is deleted.
                Dim selRows() As DataRow = dt.Select(sc.GenerateScript(False))
                If selRows.Length = 0 Then
                    ' Campaign rows are left alone here; removing a link doesn't remove the
                    ' campaign it names.
                    Dim scmDel As New SmartCommand("DELETE FROM AcSurveyCampaignLocationAs WHERE AcSurveyCampaignLocationAsID = @AcSurveyCampaignLocationAsID#s")
                    scmDel.SetParameter("AcSurveyCampaignLocationAsID", rowDel("AcSurveyCampaignLocationAsID").ToString())

                    sbScriptDel.AppendLine(scmDel.GenerateScript(scmDel.SQL, False))
                End If
            Next

            ' The batch is sent only when at least one link is missing from the fetched set.
            If sbScriptDel.ToString <> String.Empty Then
                Dim ers As New SmartAccErrMsgList

                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbScriptDel.ToString).Result
                If ers.Count > 0 Then erscMaster.Add(ers.Text)
            End If
        End If
    End Sub
#End Region

End Class
