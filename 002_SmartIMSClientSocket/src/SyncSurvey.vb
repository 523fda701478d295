''' <summary>
''' Copies survey setup one table at a time. Each row read by SmartCommand is written through its
''' own pfSync...AddNewUpdateExists procedure, then local IDs missing from what was read are deleted
''' in one batch (campaigns only on a full download). Every step adds to the same error list, so
''' one failure affects the cleanup of every later step.
''' </summary>
Public Class SyncSurvey
    Inherits SmartSync
    ''' <summary>
    ''' Takes the download mode for the run: True asks for a full download, False for updates only.
    ''' Nothing is read or written until SynchronizeData is called.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs questions with their answers, templates with their details, campaign-location links and
    ''' then campaigns, always in that order and on the caller's thread, since every write waits on
    ''' .Result before the next starts. pbarMaster is reset by each step to zero with that table's
    ''' row count as maximum, so it shows progress through the current table only, not the whole
    ''' run. eRscMaster is never cleared here, so errors already in it when this is called also skip
    ''' every cleanup.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start and end entries carry the same "Survey Download (batch ID)" label, which pairs
        ' them in the log.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Survey Download", SyncProcessBatchID), "", "")

        ' Location ID of this counter. It filters the campaign fetch below, and
        ' POSSurveyCampaignLocationAs fetches the same value again on its own.
        Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' Now.Date drops the time of day, so the window runs from midnight one calendar month back
        ' to midnight two months ahead. AddMonths keeps the day of month where that month has it
        ' and otherwise clamps to the month's last day, so a run on the 31st starts the window on
        ' the 30th of a 30-day month.
        Dim datStart As Date = Now.Date.AddMonths(-1)
        Dim datEnd As Date = Now.Date.AddMonths(2)

        ' Questions and answers are written before the template detail rows that carry
        ' AcSurveyQuestionID, and templates before the campaigns that carry AcSurveyTemplateMID.
        Call POSSurveyQuestion(pbarMaster, eRscMaster)
        Call POSSurveyTemplateM(pbarMaster, eRscMaster)
        ' Link rows are synced before the campaigns they name through AcSurveyCampaignID.
        Call POSSurveyCampaignLocationAs(pbarMaster, eRscMaster)

        ' This result is both the set of campaigns written and, on a full download, the reference
        ' list for the campaign cleanup below. Anything it then leaves out, whether by date window
        ' or location, is treated as gone.
        Dim oDatSurveyCampaign As SmartCommand = New SmartCommand("Exec pfSyncAcSurveyCampaignSelect @AcLocationID#s, @DateStart#d, @DateEnd#d, @AcClientSocketID#s, @IsUpdateOnly#s")
        oDatSurveyCampaign.SetParameter("AcLocationID", POSCounterUpload)
        oDatSurveyCampaign.SetParameter("DateStart", datStart)
        oDatSurveyCampaign.SetParameter("DateEnd", datEnd)
        oDatSurveyCampaign.SetParameter("AcClientSocketID", AcClientSocketID)
        ' "N" is passed on a full download and "Y" on any other run; the flag goes to the
        ' procedure as a string, not a boolean.
        If FIsFreshDownloadAll = True Then
            oDatSurveyCampaign.SetParameter("IsUpdateOnly", "N")
        Else
            oDatSurveyCampaign.SetParameter("IsUpdateOnly", "Y")
        End If
        ' A failed read adds to eRscMaster, and that alone is enough to skip the campaign cleanup
        ' further down.
        Dim dtbSurveyCampaign As DataTable = oDatSurveyCampaign.ExecuteDataTable(eRscMaster)

        ' Position returns to zero and the maximum becomes this table's row count; each row then
        ' adds one, so the bar reaches its maximum after the last write. With no rows the maximum
        ' is zero and the loop body never runs.
        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSurveyCampaign.Rows.Count)

        Dim iSurveyCampaign As DataRow
        For Each iSurveyCampaign In dtbSurveyCampaign.Rows
            ' The new position is computed from pbarMaster.Position as it stands, one row at a
            ' time.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents processes pending window messages so the bar repaints and the form stays
            ' responsive while each write blocks this thread; other UI events can also run
            ' mid-sync at this point.
            Application.DoEvents()

            ' A new stored-procedure command is built per row, and the Using block below disposes
            ' it at the end of each iteration. No connection is set here; running it is left to
            ' SmartSQLClient.
            Dim oCmdSurveyCampaign As New SqlClient.SqlCommand
            oCmdSurveyCampaign.CommandType = CommandType.StoredProcedure
            oCmdSurveyCampaign.CommandText = "pfSyncAcSurveyCampaignAddNewUpdateExists"
            ' CommandTimeout is in seconds, so each row's write may run up to two minutes before
            ' it fails.
            oCmdSurveyCampaign.CommandTimeout = 120

            Using oCmdSurveyCampaign
                ' Text columns go through ToString, which turns DBNull into an empty string, so a
                ' null text column is written as "" rather than NULL.
                oCmdSurveyCampaign.Parameters.Add("@AcSurveyCampaignID", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("AcSurveyCampaignID").ToString
                oCmdSurveyCampaign.Parameters.Add("@AcSurveyCampaignDesc", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("AcSurveyCampaignDesc").ToString
                oCmdSurveyCampaign.Parameters.Add("@AcSurveyTemplateMID", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("AcSurveyTemplateMID").ToString
                ' Convert.ToDateTime and Convert.ToInt32 throw InvalidCastException on DBNull.
                ' Nothing in this method catches it, so a row with a null date or Stamp ends the
                ' whole sync with an exception instead of adding to eRscMaster.
                oCmdSurveyCampaign.Parameters.Add("@SurveyStartDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyCampaign.Item("SurveyStartDate"))
                oCmdSurveyCampaign.Parameters.Add("@SurveyEndDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyCampaign.Item("SurveyEndDate"))
                oCmdSurveyCampaign.Parameters.Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("IsPOSCanDownload").ToString
                oCmdSurveyCampaign.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("AcCompanyID").ToString
                oCmdSurveyCampaign.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("CreateBy").ToString
                oCmdSurveyCampaign.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyCampaign.Item("CreateDate"))
                oCmdSurveyCampaign.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iSurveyCampaign.Item("EditBy").ToString
                oCmdSurveyCampaign.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyCampaign.Item("EditDate"))
                oCmdSurveyCampaign.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(iSurveyCampaign.Item("Stamp"))

                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                ' .Result blocks until the procedure finishes, so rows are written one at a time
                ' in the order they were read.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdSurveyCampaign).Result
                ' A failed row only adds its message text; the loop carries on with the next row,
                ' while the cleanup below will now be skipped.
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If
            End Using
        Next

        ' Collects one DELETE per unmatched local ID so all deletes run in a single call.
        Dim sbCleanSurveyCampaign As Text.StringBuilder = New Text.StringBuilder
        Dim oDatSurveyCampaign2 As New SmartSQLClientCommand("SELECT AcSurveyCampaignID FROM AcSurveyCampaign")
        ' This list of local IDs is read even when the cleanup is then skipped, and a failure here
        ' also adds to eRscMaster, which alone stops the deletes.
        Dim dtbSurveyCampaign2 As DataTable = oDatSurveyCampaign2.ExecuteDataTable(eRscMaster)
        ' Skipped whenever eRscMaster holds any error, including errors from the question,
        ' template and location steps, since they share the list. Local rows are deleted only when
        ' every read and write so far in this run reported no error, and only on a full download,
        ' since an update-only fetch lacks every unchanged campaign.
        If eRscMaster.Count = 0 And FIsFreshDownloadAll = True Then
            Dim iSurveyCampaign2 As DataRow
            ' Each local ID costs one in-memory Select over the fetched rows, with no database
            ' round trip; n local IDs mean n filter scans.
            For Each iSurveyCampaign2 In dtbSurveyCampaign2.Rows
                ' GenerateScript turns this parameterised text into the filter expression string
                ' that DataTable.Select expects.
                Dim oDatSurveyCampaign3 As SmartCommand = New SmartCommand("AcSurveyCampaignID = @AcSurveyCampaignID#s")
                oDatSurveyCampaign3.SetParameter("AcSurveyCampaignID", iSurveyCampaign2.Item("AcSurveyCampaignID").ToString)
                ' Select returns an empty array when the ID is absent from the fetched rows; only
                ' that case produces a delete.
                Dim drSurveyCampaign As DataRow() = dtbSurveyCampaign.Select(oDatSurveyCampaign3.GenerateScript(oDatSurveyCampaign3.SQL, False))
                ' Comparison is against the windowed result, so a local campaign outside the date
                ' window is deleted.
                If drSurveyCampaign.Length = 0 Then
                    Dim oCmdSurveyCampaign As SmartCommand = New SmartCommand("DELETE FROM AcSurveyCampaign WHERE AcSurveyCampaignID = @AcSurveyCampaignID#s")
                    oCmdSurveyCampaign.SetParameter("AcSurveyCampaignID", iSurveyCampaign2.Item("AcSurveyCampaignID").ToString)
                    ' GenerateScript turns the DELETE and its parameter into script text; the
                    ' batch is then run as one string with no separate parameters.
                    sbCleanSurveyCampaign.AppendLine(oCmdSurveyCampaign.GenerateScript(oCmdSurveyCampaign.SQL, False))
                End If
            Next
            ' An empty builder means every local ID matched, and no delete call is made at all.
            If sbCleanSurveyCampaign.ToString <> String.Empty Then
                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                ' The whole batch runs in one call; its errors are added to eRscMaster and so
                ' appear in the end log entry below.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbCleanSurveyCampaign.ToString).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If
            End If
        End If

        ' With errors, the end entry appends every collected message after a line break. The list
        ' is left as it is, so the caller still receives it through the ByRef parameter.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Survey Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Survey Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Syncs questions, removes local questions missing from the source together with their
    ''' answers, then syncs answers. Answers have no cleanup of their own; the only answer deletes
    ''' are those issued with a removed question.
    ''' </summary>
    Private Sub POSSurveyQuestion(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The source read has no filter or mode, so the full question list comes back on every
        ' run.
        Dim oDatSurveyQuestion As SmartCommand = New SmartCommand("SELECT * FROM AcSurveyQuestion")
        Dim dtbSurveyQuestion As DataTable = oDatSurveyQuestion.ExecuteDataTable(erscMaster)

        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSurveyQuestion.Rows.Count)

        Dim iSurveyQuestion As DataRow
        For Each iSurveyQuestion In dtbSurveyQuestion.Rows
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim oCmdSurveyQuestion As New SqlClient.SqlCommand
            oCmdSurveyQuestion.CommandType = CommandType.StoredProcedure
            oCmdSurveyQuestion.CommandText = "pfSyncAcSurveyQuestionAddNewUpdateExists"
            oCmdSurveyQuestion.CommandTimeout = 120

            Using oCmdSurveyQuestion
                oCmdSurveyQuestion.Parameters.Add("@AcSurveyQuestionID", SqlDbType.NVarChar).Value = iSurveyQuestion.Item("AcSurveyQuestionID").ToString
                oCmdSurveyQuestion.Parameters.Add("@AcSurveyQuestionDesc", SqlDbType.NVarChar).Value = iSurveyQuestion.Item("AcSurveyQuestionDesc").ToString
                oCmdSurveyQuestion.Parameters.Add("@SurveyQuestion", SqlDbType.NVarChar).Value = iSurveyQuestion.Item("SurveyQuestion").ToString
                oCmdSurveyQuestion.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = iSurveyQuestion.Item("IsActive").ToString
                oCmdSurveyQuestion.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iSurveyQuestion.Item("CreateBy").ToString
                oCmdSurveyQuestion.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyQuestion.Item("CreateDate"))
                oCmdSurveyQuestion.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iSurveyQuestion.Item("EditBy").ToString
                oCmdSurveyQuestion.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyQuestion.Item("EditDate"))
                oCmdSurveyQuestion.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(iSurveyQuestion.Item("Stamp"))

                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdSurveyQuestion).Result
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End Using
        Next

        Dim sbCleanSurveyQuestion As Text.StringBuilder = New Text.StringBuilder
        Dim oDatSurveyQuestion2 As New SmartSQLClientCommand("SELECT AcSurveyQuestionID FROM AcSurveyQuestion")
        Dim dtbSurveyQuestion2 As DataTable = oDatSurveyQuestion2.ExecuteDataTable(erscMaster)
        ' Runs in both full and update-only modes, unlike the campaign cleanup; it is skipped once
        ' erscMaster holds any error, including one from the question writes just above.
        If erscMaster.Count = 0 Then
            Dim iSurveyQuestion2 As DataRow
            For Each iSurveyQuestion2 In dtbSurveyQuestion2.Rows
                Dim oDatSurveyQuestion3 As SmartCommand = New SmartCommand("AcSurveyQuestionID = @AcSurveyQuestionID#s")
                oDatSurveyQuestion3.SetParameter("AcSurveyQuestionID", iSurveyQuestion2.Item("AcSurveyQuestionID").ToString)
                ' Same in-memory ID lookup as the campaign cleanup, rendered through the
                ' one-argument GenerateScript call.
                Dim drSurveyQuestion As DataRow() = dtbSurveyQuestion.Select(oDatSurveyQuestion3.GenerateScript(False))
                If drSurveyQuestion.Length = 0 Then
                    ' Each unmatched question yields a two-statement script that deletes the
                    ' question and then its answers; both statements use the same
                    ' @AcSurveyQuestionID, set once below.
                    Dim sbCmdSurveyQuestion As New Text.StringBuilder
                    With sbCmdSurveyQuestion
                        .AppendLine("DELETE FROM AcSurveyQuestion WHERE AcSurveyQuestionID = @AcSurveyQuestionID#s")
                        .AppendLine("")
                        .AppendLine("DELETE FROM AcSurveyAnswer WHERE AcSurveyQuestionID = @AcSurveyQuestionID#s")
                    End With
                    Dim oCmdSurveyQuestion As SmartCommand = New SmartCommand(sbCmdSurveyQuestion.ToString)
                    oCmdSurveyQuestion.SetParameter("AcSurveyQuestionID", iSurveyQuestion2.Item("AcSurveyQuestionID").ToString)
                    sbCleanSurveyQuestion.AppendLine(oCmdSurveyQuestion.GenerateScript(oCmdSurveyQuestion.SQL, False))
                End If
            Next
            If sbCleanSurveyQuestion.ToString <> String.Empty Then
                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                ' All question-and-answer deletes run together in one call.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbCleanSurveyQuestion.ToString).Result
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End If
        End If

        ' Answers are read and written after the question cleanup, so a question removed above has
        ' already lost its local answers before any answer is written.
        Dim oDatSurveyAnswer As SmartCommand = New SmartCommand("SELECT * FROM AcSurveyAnswer")
        Dim dtbSurveyAnswer As DataTable = oDatSurveyAnswer.ExecuteDataTable(erscMaster)

        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSurveyAnswer.Rows.Count)

        Dim iSurveyAnswer As DataRow
        For Each iSurveyAnswer In dtbSurveyAnswer.Rows
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim oCmdSurveyAnswer As New SqlClient.SqlCommand
            oCmdSurveyAnswer.CommandType = CommandType.StoredProcedure
            oCmdSurveyAnswer.CommandText = "pfSyncAcSurveyAnswerAddNewUpdateExists"
            oCmdSurveyAnswer.CommandTimeout = 120

            Using oCmdSurveyAnswer
                oCmdSurveyAnswer.Parameters.Add("@AcSurveyAnswerID", SqlDbType.NVarChar).Value = iSurveyAnswer.Item("AcSurveyAnswerID").ToString
                oCmdSurveyAnswer.Parameters.Add("@AcSurveyQuestionID", SqlDbType.NVarChar).Value = iSurveyAnswer.Item("AcSurveyQuestionID").ToString
                oCmdSurveyAnswer.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(iSurveyAnswer.Item("ItemNo"))
                ' ItemNo goes in as Int and ItemDisplaySeq as Decimal; Convert throws on DBNull or
                ' on text that is not a number.
                oCmdSurveyAnswer.Parameters.Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(iSurveyAnswer.Item("ItemDisplaySeq"))
                oCmdSurveyAnswer.Parameters.Add("@SurveyAnswer", SqlDbType.NVarChar).Value = iSurveyAnswer.Item("SurveyAnswer").ToString
                oCmdSurveyAnswer.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iSurveyAnswer.Item("CreateBy").ToString
                oCmdSurveyAnswer.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyAnswer.Item("CreateDate"))
                oCmdSurveyAnswer.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iSurveyAnswer.Item("EditBy").ToString
                oCmdSurveyAnswer.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyAnswer.Item("EditDate"))
                oCmdSurveyAnswer.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(iSurveyAnswer.Item("Stamp"))

                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdSurveyAnswer).Result
                ' As with questions, an error adds to erscMaster without stopping the loop.
                ' Nothing later in this step checks the list, so answer errors only affect the
                ' template, link and campaign cleanups that follow.
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Same shape as the question step: master rows are synced, unmatched masters are deleted
    ''' together with their detail rows, then detail rows are synced. Detail rows have no cleanup of
    ''' their own.
    ''' </summary>
    Private Sub POSSurveyTemplateM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim oDatSurveyTemplateM As SmartCommand = New SmartCommand("SELECT * FROM AcSurveyTemplateM")
        ' Like the question read, this has no filter or mode, so every run fetches the full
        ' template list.
        Dim dtbSurveyTemplateM As DataTable = oDatSurveyTemplateM.ExecuteDataTable(erscMaster)

        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSurveyTemplateM.Rows.Count)

        Dim iSurveyTemplateM As DataRow
        For Each iSurveyTemplateM In dtbSurveyTemplateM.Rows
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim oCmdSurveyTemplateM As New SqlClient.SqlCommand
            oCmdSurveyTemplateM.CommandType = CommandType.StoredProcedure
            oCmdSurveyTemplateM.CommandText = "pfSyncAcSurveyTemplateMAddNewUpdateExists"
            oCmdSurveyTemplateM.CommandTimeout = 120

            Using oCmdSurveyTemplateM
                oCmdSurveyTemplateM.Parameters.Add("@AcSurveyTemplateMID", SqlDbType.NVarChar).Value = iSurveyTemplateM.Item("AcSurveyTemplateMID").ToString
                oCmdSurveyTemplateM.Parameters.Add("@AcSurveyTemplateMDesc", SqlDbType.NVarChar).Value = iSurveyTemplateM.Item("AcSurveyTemplateMDesc").ToString
                oCmdSurveyTemplateM.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = iSurveyTemplateM.Item("IsActive").ToString
                oCmdSurveyTemplateM.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iSurveyTemplateM.Item("CreateBy").ToString
                oCmdSurveyTemplateM.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyTemplateM.Item("CreateDate"))
                oCmdSurveyTemplateM.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iSurveyTemplateM.Item("EditBy").ToString
                oCmdSurveyTemplateM.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyTemplateM.Item("EditDate"))
                oCmdSurveyTemplateM.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(iSurveyTemplateM.Item("Stamp"))

                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdSurveyTemplateM).Result
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End Using
        Next

        Dim sbCleanSurveyTemplateM As Text.StringBuilder = New Text.StringBuilder
        Dim oDatSurveyTemplateM2 As New SmartSQLClientCommand("SELECT AcSurveyTemplateMID FROM AcSurveyTemplateM")
        Dim dtbSurveyTemplateM2 As DataTable = oDatSurveyTemplateM2.ExecuteDataTable(erscMaster)
        ' Skipped on any error so far, which includes question and answer errors from the earlier
        ' step as well as this step's own writes.
        If erscMaster.Count = 0 Then
            Dim iSurveyTemplateM2 As DataRow
            For Each iSurveyTemplateM2 In dtbSurveyTemplateM2.Rows
                Dim oDatSurveyTemplateM3 As SmartCommand = New SmartCommand("AcSurveyTemplateMID = @AcSurveyTemplateMID#s")
                oDatSurveyTemplateM3.SetParameter("AcSurveyTemplateMID", iSurveyTemplateM2.Item("AcSurveyTemplateMID").ToString)
                Dim drSurveyTemplateM As DataRow() = dtbSurveyTemplateM.Select(oDatSurveyTemplateM3.GenerateScript(False))
                If drSurveyTemplateM.Length = 0 Then
                    ' One script deletes the master row and then its AcSurveyTemplateD rows, both
                    ' by the same AcSurveyTemplateMID.
                    Dim sbCmdSurveyTemplateM As New Text.StringBuilder
                    With sbCmdSurveyTemplateM
                        .AppendLine("DELETE FROM AcSurveyTemplateM WHERE AcSurveyTemplateMID = @AcSurveyTemplateMID#s")
                        .AppendLine("")
                        .AppendLine("DELETE FROM AcSurveyTemplateD WHERE AcSurveyTemplateMID = @AcSurveyTemplateMID#s")
                    End With
                    Dim oCmdSurveyTemplateM As SmartCommand = New SmartCommand(sbCmdSurveyTemplateM.ToString)
                    oCmdSurveyTemplateM.SetParameter("AcSurveyTemplateMID", iSurveyTemplateM2.Item("AcSurveyTemplateMID").ToString)
                    sbCleanSurveyTemplateM.AppendLine(oCmdSurveyTemplateM.GenerateScript(oCmdSurveyTemplateM.SQL, False))
                End If
            Next
            If sbCleanSurveyTemplateM.ToString <> String.Empty Then
                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbCleanSurveyTemplateM.ToString).Result
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End If
        End If

        ' Detail rows are written after the master cleanup; each carries AcSurveyTemplateMID and
        ' AcSurveyQuestionID, both written by earlier steps.
        Dim oDatSurveyTemplateD As SmartCommand = New SmartCommand("SELECT * FROM AcSurveyTemplateD")
        Dim dtbSurveyTemplateD As DataTable = oDatSurveyTemplateD.ExecuteDataTable(erscMaster)

        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSurveyTemplateD.Rows.Count)

        Dim iSurveyTemplateD As DataRow
        For Each iSurveyTemplateD In dtbSurveyTemplateD.Rows
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim oCmdSurveyTemplateD As New SqlClient.SqlCommand
            oCmdSurveyTemplateD.CommandType = CommandType.StoredProcedure
            oCmdSurveyTemplateD.CommandText = "pfSyncAcSurveyTemplateDAddNewUpdateExists"
            oCmdSurveyTemplateD.CommandTimeout = 120

            Using oCmdSurveyTemplateD
                oCmdSurveyTemplateD.Parameters.Add("@AcSurveyTemplateDID", SqlDbType.NVarChar).Value = iSurveyTemplateD.Item("AcSurveyTemplateDID").ToString
                oCmdSurveyTemplateD.Parameters.Add("@AcSurveyTemplateMID", SqlDbType.NVarChar).Value = iSurveyTemplateD.Item("AcSurveyTemplateMID").ToString
                ' ItemNo and ItemDisplaySeq are converted as in the answer step and throw the same
                ' way on DBNull.
                oCmdSurveyTemplateD.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(iSurveyTemplateD.Item("ItemNo"))
                oCmdSurveyTemplateD.Parameters.Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(iSurveyTemplateD.Item("ItemDisplaySeq"))
                oCmdSurveyTemplateD.Parameters.Add("@AcSurveyQuestionID", SqlDbType.NVarChar).Value = iSurveyTemplateD.Item("AcSurveyQuestionID").ToString
                oCmdSurveyTemplateD.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iSurveyTemplateD.Item("CreateBy").ToString
                oCmdSurveyTemplateD.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyTemplateD.Item("CreateDate"))
                oCmdSurveyTemplateD.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iSurveyTemplateD.Item("EditBy").ToString
                oCmdSurveyTemplateD.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyTemplateD.Item("EditDate"))
                oCmdSurveyTemplateD.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(iSurveyTemplateD.Item("Stamp"))

                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdSurveyTemplateD).Result
                ' Detail errors stay in erscMaster and so skip the link and campaign cleanups that
                ' run after this step.
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Syncs the campaign-location links for this counter's location, then removes local links that
    ''' were not fetched.
    ''' </summary>
    Private Sub POSSurveyCampaignLocationAs(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        ' Fetched again here rather than taken from SynchronizeData; both values come from
        ' GetPOSCounterUpload.
        Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Only this location's links are read, so a local link stored for another location finds
        ' no match in the cleanup below and is deleted.
        Dim oDatSurveyCampaignLocationAs As SmartCommand = New SmartCommand("SELECT * FROM AcSurveyCampaignLocationAs WHERE AcLocationID = @AcLocationID#s")
        oDatSurveyCampaignLocationAs.SetParameter("AcLocationID", POSCounterUpload)
        Dim dtbSurveyCampaignLocationAs As DataTable = oDatSurveyCampaignLocationAs.ExecuteDataTable(erscMaster)

        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSurveyCampaignLocationAs.Rows.Count)

        Dim iSurveyCampaignLocationAs As DataRow
        For Each iSurveyCampaignLocationAs In dtbSurveyCampaignLocationAs.Rows
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim oCmdSurveyCampaignLocationAs As New SqlClient.SqlCommand
            oCmdSurveyCampaignLocationAs.CommandType = CommandType.StoredProcedure
            oCmdSurveyCampaignLocationAs.CommandText = "pfSyncAcSurveyCampaignLocationAsAddNewUpdateExists"
            oCmdSurveyCampaignLocationAs.CommandTimeout = 120

            Using oCmdSurveyCampaignLocationAs
                oCmdSurveyCampaignLocationAs.Parameters.Add("@AcSurveyCampaignLocationAsID", SqlDbType.NVarChar).Value = iSurveyCampaignLocationAs.Item("AcSurveyCampaignLocationAsID").ToString
                oCmdSurveyCampaignLocationAs.Parameters.Add("@AcSurveyCampaignID", SqlDbType.NVarChar).Value = iSurveyCampaignLocationAs.Item("AcSurveyCampaignID").ToString
                oCmdSurveyCampaignLocationAs.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = iSurveyCampaignLocationAs.Item("AcLocationID").ToString
                oCmdSurveyCampaignLocationAs.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = iSurveyCampaignLocationAs.Item("IsActive").ToString
                oCmdSurveyCampaignLocationAs.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iSurveyCampaignLocationAs.Item("CreateBy").ToString
                oCmdSurveyCampaignLocationAs.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyCampaignLocationAs.Item("CreateDate"))
                oCmdSurveyCampaignLocationAs.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iSurveyCampaignLocationAs.Item("EditBy").ToString
                oCmdSurveyCampaignLocationAs.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(iSurveyCampaignLocationAs.Item("EditDate"))
                oCmdSurveyCampaignLocationAs.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(iSurveyCampaignLocationAs.Item("Stamp"))

                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdSurveyCampaignLocationAs).Result
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End Using
        Next

        Dim sbCleanCampaignLocationAs As Text.StringBuilder = New Text.StringBuilder
        ' Only AcSurveyCampaignLocationAsID is read, so one row comes back per local link.
        Dim oDatCampaignLocationAs2 As New SmartSQLClientCommand("SELECT AcSurveyCampaignLocationAsID FROM AcSurveyCampaignLocationAs")
        Dim dtbCampaignLocationAs2 As DataTable = oDatCampaignLocationAs2.ExecuteDataTable(erscMaster)
        ' Runs in both modes; skipped on any error from questions, answers, templates, their
        ' details or this step's link writes.
        If erscMaster.Count = 0 Then
            Dim iCampaignLocationAs2 As DataRow
            For Each iCampaignLocationAs2 In dtbCampaignLocationAs2.Rows
                Dim oDatCampaignLocationAs3 As SmartCommand = New SmartCommand("AcSurveyCampaignLocationAsID = @AcSurveyCampaignLocationAsID#s")
                oDatCampaignLocationAs3.SetParameter("AcSurveyCampaignLocationAsID", iCampaignLocationAs2.Item("AcSurveyCampaignLocationAsID").ToString)
                ' Matching is by link ID. Every local link whose AcSurveyCampaignLocationAsID was
                ' not read is removed. If none came back, every local link is deleted.
                Dim drCampaignLocationAs As DataRow() = dtbSurveyCampaignLocationAs.Select(oDatCampaignLocationAs3.GenerateScript(False))
                If drCampaignLocationAs.Length = 0 Then
                    ' Deletes that one link.
                    Dim oCmdCampaignLocationAs As SmartCommand = New SmartCommand("DELETE FROM AcSurveyCampaignLocationAs WHERE AcSurveyCampaignLocationAsID = @AcSurveyCampaignLocationAsID#s")
                    oCmdCampaignLocationAs.SetParameter("AcSurveyCampaignLocationAsID", iCampaignLocationAs2.Item("AcSurveyCampaignLocationAsID").ToString)
                    sbCleanCampaignLocationAs.AppendLine(oCmdCampaignLocationAs.GenerateScript(oCmdCampaignLocationAs.SQL, False))
                End If
            Next
            If sbCleanCampaignLocationAs.ToString <> String.Empty Then
                Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                ' One batch call; its errors land in erscMaster before the campaign step starts,
                ' so a failed link cleanup also skips the campaign cleanup.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbCleanCampaignLocationAs.ToString).Result
                If eRsc.Count > 0 Then
                    erscMaster.Add(eRsc.Text)
                End If
            End If
        End If
    End Sub

End Class
