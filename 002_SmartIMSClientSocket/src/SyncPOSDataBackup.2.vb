' Backs up point-of-sale sales documents and audit rows, and replays logged quotation deletions,
' by turning each pending row into a text call to a stored procedure and running it. Each method
' reads pending rows with SmartSQLClientCommand and gets parameter lists once from
' GetServerStoredProcParameters. For each row it fills a SmartCommand, turns it into script text
' with GenerateScript(False) and runs that text with ExecuteNonQueryCommand. After a send that
' reported no error, it marks the source row through SmartSQLClient. Errors from every step pile
' up in the caller's erscMaster, passed ByRef; both backup methods do no work when that list is
' non-empty after their first select. Every call is stamped with the AcClientSocketID,
' FAcLocationID and FAcTerminalID members.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils.Menu

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Backs up each sales document as one batch: header, then payments, lines, bonus point plans,
    ''' promotion types and stock remarks. The document is marked as backed up only if its child
    ''' selects and that batch reported no error.
    ''' </summary>
    Private Sub DoBackup_AcCSM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        ' The status text is set before the select, so the label changes even when the select
        ' fails or returns no rows.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSM..."))

        ' e is shared by the header select and by every child select of every document. It is
        ' replaced only in the error branch near the end of the loop, so errors from one
        ' document's child selects are charged to that document alone.
        Dim e As New SmartAccErrMsgList

        ' Each returned row must have a DocumentNo column; it is the key for all five child
        ' selects and for the marking call.
        Dim cmdSelect As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMSelect ")

        Dim dtSource As DataTable
        dtSource = cmdSelect.ExecuteDataTable(e)
        If e.Count > 0 Then
            erscMaster.Add(e.Text)
        End If

        ' A select error is copied into erscMaster above. If an earlier step already reported
        ' errors, nothing is sent.
        If erscMaster.Count = 0 Then

            ' The bar is reset and sized to the header count, so each document moves it by one
            ' step; with 40 headers it runs from 1 to 40 of 40.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSource.Rows.Count)

            Dim iCount As Integer = 0
            Dim iCountMax As Integer = dtSource.Rows.Count

            ' With no pending headers the method returns before fetching any parameter lists.
            If iCountMax = 0 Then
                Exit Sub
            End If

            ' The six parameter lists are fetched once, before the loop, and reused for every
            ' document and child row. Each list is read by its ORDINAL_POSITION, SmartCommandParam
            ' and PARAMETER_NAME_ONLY columns. Errors from all six fetches go straight into
            ' erscMaster, and the one check after the last fetch stops the method before any row
            ' is sent.
            Dim dtCSMAddNewUpdateExists As DataTable
            dtCSMAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcCSMAddNewUpdateExists", erscMaster)

            Dim dtCSMPaymentAddNewUpdateExists As DataTable
            dtCSMPaymentAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcCSMPaymentAddNewUpdateExists", erscMaster)

            Dim dtCSDAddNewUpdateExists As DataTable
            dtCSDAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcCSDAddNewUpdateExists", erscMaster)

            Dim dtCSDItemBonusPointPlanAddNewUpdateExists As DataTable
            dtCSDItemBonusPointPlanAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcCSDItemBonusPointPlanAddNewUpdateExists", erscMaster)

            Dim dtPromotionTypeAddNewUpdateExists As DataTable
            dtPromotionTypeAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcCSDPromotionTypeAddNewUpdateExists", erscMaster)

            Dim dtStockRemarkAddNewUpdateExists As DataTable
            dtStockRemarkAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcCSDStockRemarkAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            ' Each document is sent and marked on its own, so one failed document does not stop
            ' the marking of later ones.
            For Each dr As DataRow In dtSource.Rows

                ' iCount counts documents reached, including ones whose send fails, so the label
                ' shows progress through the list, not successes.
                iCount += 1

                ' Position is read back from the bar and increased by one, not set from iCount.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSM [{0}/{1}]...", iCount.ToString, iCountMax.ToString))

                ' DoEvents lets pending window messages run so the bar and label repaint between
                ' documents; other UI events can also run inside this loop at that point.
                Application.DoEvents()

                ' strDocumentNo keys the five child selects; the marking call reads
                ' dr("DocumentNo") again on its own.
                Dim strDocumentNo As String = dr("DocumentNo").ToString()

                Dim currentStringBuilder As StringBuilder

                Dim currentSmartCommand As SmartCommand
                ' Builds "Exec name" on its own line, then the placeholders joined by commas in
                ' ORDINAL_POSITION order. With three parameters p1, p2, p3 the second line reads
                ' "p1,p2,p3", because only the first placeholder gets no leading comma. Every
                ' child table below builds its text the same way.
                currentStringBuilder = New StringBuilder
                With currentStringBuilder
                    .AppendLine("Exec pfSyncPOS_AcCSMAddNewUpdateExists ")
                    Dim currentCount As Integer = 1
                    ' An empty filter with the ORDINAL_POSITION sort returns every parameter row
                    ' in declared order, which keeps the placeholders positional.
                    For Each parameterRow In dtCSMAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                        If currentCount = 1 Then
                            .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                        End If
                        currentCount += 1
                    Next
                End With

                ' docStringBuilder gathers the header script and every child script of this
                ' document, so the whole document goes out as one command text.
                Dim docStringBuilder As New StringBuilder
                currentSmartCommand = New SmartCommand(currentStringBuilder.ToString)

                With currentSmartCommand
                    ' A value is copied only when a parameter name matches a column of the source
                    ' row; parameters with no such column get no value from this loop.
                    For Each parameterRow In dtCSMAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                        Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                        If dr.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(currentParameter, dr(currentParameter))
                        End If
                    Next
                    ' These are set after the row values on every sent row. Today gives the local
                    ' date only and Now the local date and time, and IsBackupSync is the fixed
                    ' flag "Y". Now is read separately for SyncPOSDateTime and BackupSyncDate, so
                    ' the two can differ slightly.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    ' GenerateScript(False) only turns the filled command into text; nothing runs
                    ' until the whole document is sent below.
                    docStringBuilder.AppendLine(.GenerateScript(False))

                    ' Selects this document's payments by DocumentNo; any error lands in the
                    ' shared e and is handled before the batch is sent.
                    Dim cmdSelectPayment As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMPaymentSelectByDocumentNo @DocumentNo#s ")

                    cmdSelectPayment.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtCSMPayment As DataTable
                    dtCSMPayment = cmdSelectPayment.ExecuteDataTable(e)
                    ' A Nothing result becomes an empty table, so the loop runs zero times instead
                    ' of failing, and no payment calls are added.
                    If dtCSMPayment Is Nothing Then dtCSMPayment = New DataTable

                    ' Each payment row adds one call to the batch. It is built like the header
                    ' call but from the payment parameter list and the payment row's columns.
                    For Each rowCSMPayment As DataRow In dtCSMPayment.Rows
                        Dim currentPaymentStringBuilder As StringBuilder

                        Dim currentPaymentSmartCommand As SmartCommand
                        currentPaymentStringBuilder = New StringBuilder
                        With currentPaymentStringBuilder
                            .AppendLine("Exec pfSyncPOS_AcCSMPaymentAddNewUpdateExists ")
                            Dim currentCount As Integer = 1
                            For Each parameterRow In dtCSMPaymentAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                If currentCount = 1 Then
                                    .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                                Else
                                    .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                                End If
                                currentCount += 1
                            Next
                        End With

                        Dim currentPaymentDocStringBuilder As New StringBuilder
                        currentPaymentSmartCommand = New SmartCommand(currentPaymentStringBuilder.ToString)

                        With currentPaymentSmartCommand
                            For Each parameterRow In dtCSMPaymentAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                                If rowCSMPayment.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                    .SetParameter(currentParameter, rowCSMPayment(currentParameter))
                                End If
                            Next
                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            ' The per-row builder holds a single script and is copied at once into
                            ' docStringBuilder, so payment calls follow the header in the order
                            ' the select returned them.
                            currentPaymentDocStringBuilder.AppendLine(.GenerateScript(False))
                            docStringBuilder.AppendLine(currentPaymentDocStringBuilder.ToString)

                        End With

                    Next

                    ' Document line rows are added after all payment calls.
                    Dim cmdSelectDoc As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSDSelectByDocumentNo @DocumentNo#s ")

                    cmdSelectDoc.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtCSD As DataTable
                    dtCSD = cmdSelectDoc.ExecuteDataTable(e)
                    ' As with payments, a missing table adds no line calls.
                    If dtCSD Is Nothing Then dtCSD = New DataTable

                    For Each rowCSD As DataRow In dtCSD.Rows
                        Dim currentDocStringBuilder As StringBuilder

                        Dim currentDocSmartCommand As SmartCommand
                        currentDocStringBuilder = New StringBuilder
                        With currentDocStringBuilder
                            .AppendLine("Exec pfSyncPOS_AcCSDAddNewUpdateExists ")
                            Dim currentCount As Integer = 1
                            For Each parameterRow In dtCSDAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                If currentCount = 1 Then
                                    .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                                Else
                                    .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                                End If
                                currentCount += 1
                            Next
                        End With

                        Dim currentDocDocStringBuilder As New StringBuilder
                        currentDocSmartCommand = New SmartCommand(currentDocStringBuilder.ToString)

                        With currentDocSmartCommand
                            For Each parameterRow In dtCSDAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                                ' Columns are looked up on rowCSD's own table, which is the line
                                ' select's result, not the header table.
                                If rowCSD.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                    .SetParameter(currentParameter, rowCSD(currentParameter))
                                End If
                            Next
                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            currentDocDocStringBuilder.AppendLine(.GenerateScript(False))
                        End With
                        ' The append comes after the With block here; the text added is the same
                        ' as appending inside it.
                        docStringBuilder.AppendLine(currentDocDocStringBuilder.ToString)
                    Next

                    ' Bonus point plan rows are added after all line calls, again keyed only by
                    ' DocumentNo.
                    Dim cmdSelectBonusSet As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSDItemBonusPointPlanSelectByDocumentNo @DocumentNo#s ")

                    cmdSelectBonusSet.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtCSDItemBonusPointPlan As DataTable
                    dtCSDItemBonusPointPlan = cmdSelectBonusSet.ExecuteDataTable(e)
                    ' A missing table adds no bonus point plan calls.
                    If dtCSDItemBonusPointPlan Is Nothing Then dtCSDItemBonusPointPlan = New DataTable

                    For Each rowCSDItemBonusPointPlan As DataRow In dtCSDItemBonusPointPlan.Rows
                        Dim currentItemBonusSetStringBuilder As StringBuilder

                        Dim currentItemBonusSetSmartCommand As SmartCommand
                        currentItemBonusSetStringBuilder = New StringBuilder
                        With currentItemBonusSetStringBuilder
                            .AppendLine("Exec pfSyncPOS_AcCSDItemBonusPointPlanAddNewUpdateExists ")
                            Dim currentCount As Integer = 1
                            For Each parameterRow In dtCSDItemBonusPointPlanAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                If currentCount = 1 Then
                                    .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                                Else
                                    .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                                End If
                                currentCount += 1
                            Next
                        End With

                        Dim currentItemBonusSetDocStringBuilder As New StringBuilder
                        currentItemBonusSetSmartCommand = New SmartCommand(currentItemBonusSetStringBuilder.ToString)

                        With currentItemBonusSetSmartCommand
                            For Each parameterRow In dtCSDItemBonusPointPlanAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                                If rowCSDItemBonusPointPlan.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                    .SetParameter(currentParameter, rowCSDItemBonusPointPlan(currentParameter))
                                End If
                            Next
                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            currentItemBonusSetDocStringBuilder.AppendLine(.GenerateScript(False))
                            docStringBuilder.AppendLine(currentItemBonusSetDocStringBuilder.ToString)
                        End With

                    Next


                    ' Promotion type rows use dtPromotionTypeAddNewUpdateExists both for the
                    ' placeholder text and for the value names.
                    Dim cmdSelectPromotionType As New SmartSQLClientCommand("EXEC pfSyncBackupACCSDPromotionTypeSelectByDocumentNo @DocumentNo#s ")

                    cmdSelectPromotionType.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtCSDPromotionType As DataTable
                    dtCSDPromotionType = cmdSelectPromotionType.ExecuteDataTable(e)
                    ' A missing table adds no promotion type calls.
                    If dtCSDPromotionType Is Nothing Then dtCSDPromotionType = New DataTable

                    For Each rowCSDPromotionType As DataRow In dtCSDPromotionType.Rows
                        Dim currentPromotionTypeStringBuilder As StringBuilder

                        Dim currentPromotionTypeSmartCommand As SmartCommand
                        currentPromotionTypeStringBuilder = New StringBuilder
                        With currentPromotionTypeStringBuilder
                            .AppendLine("Exec pfSyncPOS_ACCSDPromotionTypeAddNewUpdateExists ")
                            Dim currentCount As Integer = 1
                            For Each parameterRow In dtPromotionTypeAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                If currentCount = 1 Then
                                    .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                                Else
                                    .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                                End If
                                currentCount += 1
                            Next
                        End With

                        Dim currentPromotionTypeDocStringBuilder As New StringBuilder
                        currentPromotionTypeSmartCommand = New SmartCommand(currentPromotionTypeStringBuilder.ToString)

                        With currentPromotionTypeSmartCommand
                            For Each parameterRow In dtPromotionTypeAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                                If rowCSDPromotionType.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                    .SetParameter(currentParameter, rowCSDPromotionType(currentParameter))
                                End If
                            Next
                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            currentPromotionTypeDocStringBuilder.AppendLine(.GenerateScript(False))
                            docStringBuilder.AppendLine(currentPromotionTypeDocStringBuilder.ToString)
                        End With

                    Next

                    ' Stock remark rows make up the last part of the batch.
                    Dim cmdSelectStockRemark As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSDStockRemarkSelectByDocumentNo @DocumentNo#s ")

                    cmdSelectStockRemark.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtCSDStockRemark As DataTable
                    dtCSDStockRemark = cmdSelectStockRemark.ExecuteDataTable(e)
                    ' A missing table adds no stock remark calls.
                    If dtCSDStockRemark Is Nothing Then dtCSDStockRemark = New DataTable

                    For Each rowCSDStockRemark As DataRow In dtCSDStockRemark.Rows
                        Dim currentStockRemarkStringBuilder As StringBuilder

                        Dim currentStockRemarkSmartCommand As SmartCommand
                        currentStockRemarkStringBuilder = New StringBuilder
                        With currentStockRemarkStringBuilder
                            .AppendLine("Exec pfSyncPOS_AcCSDStockRemarkAddNewUpdateExists ")
                            Dim currentCount As Integer = 1
                            For Each parameterRow In dtStockRemarkAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                If currentCount = 1 Then
                                    .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                                Else
                                    .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                                End If
                                currentCount += 1
                            Next
                        End With

                        Dim currentStockRemarkDocStringBuilder As New StringBuilder
                        currentStockRemarkSmartCommand = New SmartCommand(currentStockRemarkStringBuilder.ToString)

                        With currentStockRemarkSmartCommand
                            For Each parameterRow In dtStockRemarkAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                                Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                                If rowCSDStockRemark.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                    .SetParameter(currentParameter, rowCSDStockRemark(currentParameter))
                                End If
                            Next
                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            currentStockRemarkDocStringBuilder.AppendLine(.GenerateScript(False))
                            docStringBuilder.AppendLine(currentStockRemarkDocStringBuilder.ToString)
                        End With

                    Next

                    ' Collects this document's select, send and marking errors. They are copied
                    ' into erscMaster.
                    Dim e1 As New SmartAccErrMsgList

                    ' The Try covers building, sending and marking, so an exception is recorded
                    ' for this document and the loop goes on with the next one.
                    Try
                        Dim currentFinalSmartCommand As SmartCommand
                        currentFinalSmartCommand = New SmartCommand(docStringBuilder.ToString)
                        ' Failures of the child selects or the batch are added to e1 rather than
                        ' thrown, and the check below relies on that.
                        If e.Count > 0 Then
                            ' If any child select of this document failed, the batch is not sent,
                            ' because a failed select would leave that part of the document out.
                            ' The errors move to e1, and e is renewed so the next document starts
                            ' with an empty list.
                            e1.Add(e.Text)
                            e = New SmartAccErrMsgList
                        Else
                            ' Runs the header and all child calls of this document as one command
                            ' text.
                            currentFinalSmartCommand.ExecuteNonQueryCommand(e1)
                        End If
                        If e1.Count > 0 Then erscMaster.Add(e1.Text)

                        ' Marking happens only when both the child selects and the send left e1
                        ' empty, so an unsent or failed document stays unmarked.
                        If e1.Count = 0 Then

                            Dim cmd As New SqlCommand
                            cmd.CommandType = CommandType.Text
                            ' The procedure takes the document number as its only parameter, bound
                            ' as NVarChar from the header row.
                            cmd.CommandText = "EXEC pfSyncBackupAcCSMUpdateByDocument @DocumentNo "

                            Using cmd

                                cmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr("DocumentNo").ToString()

                                ' Result blocks this thread until the call finishes. The returned
                                ' list replaces e1, so only marking errors are checked next.
                                e1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                                If e1.Count > 0 Then
                                    erscMaster.Add(e1.Text)
                                End If

                            End Using

                        End If

                    Catch ex As Exception
                        ' ToString includes the exception type and stack trace. The text goes into
                        ' e1 and is then copied into erscMaster.
                        e1.Add(ex.ToString)
                        erscMaster.Add(e1.Text)
                    End Try

                End With

            Next


        End If
    End Sub

    ''' <summary>
    ''' Replays each logged quotation deletion as a pfSyncPOS_AcCSMDelete call, then updates that
    ''' document's log entry. Unlike the backup methods, it does not look at erscMaster on entry and
    ''' does not reset the progress bar, so the bar goes on from whatever position and maximum it
    ''' already has.
    ''' </summary>
    Private Sub DoCheckAcCSMDeletedQuotation(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        ' e holds the errors of the log select, the parameter fetch and the log updates.
        Dim e As New SmartAccErrMsgList

        Dim cmdSelect As New SmartSQLClientCommand("EXEC pfSyncBackupAcPosQuotationDeletedLogSelect")

        Dim dtSource As DataTable
        ' A select error is copied into erscMaster and ends the method, so no deletion is
        ' replayed.
        dtSource = cmdSelect.ExecuteDataTable(e)
        If e.Count > 0 Then
            erscMaster.Add(e.Text)
            Exit Sub
        End If

        Dim iCount As Integer = 0
        Dim iCountMax As Integer = dtSource.Rows.Count

        ' For an empty log the method returns before fetching the delete procedure's parameters.
        If iCountMax = 0 Then
            Exit Sub
        End If

        Dim dtPOSCSMDelete As DataTable
        ' The parameter list is fetched once for all log rows; its errors go into e first and are
        ' copied into erscMaster before leaving.
        dtPOSCSMDelete = GetServerStoredProcParameters("pfSyncPOS_AcCSMDelete", e)
        If e.Count > 0 Then
            erscMaster.Add(e.Text)
            Exit Sub
        End If

        ' There is no Try in this loop, so an exception from building or running a call leaves the
        ' method and skips the remaining log rows.
        For Each dr As DataRow In dtSource.Rows

            iCount += 1

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Checking Deleted Quotation [{0}/{1}]...", iCount.ToString, iCountMax.ToString))

            Application.DoEvents()

            Dim strDocumentNo As String = dr("DocumentNo").ToString()

            Dim currentStringBuilder As New StringBuilder

            With currentStringBuilder
                ' The placeholder line is built as in the backup methods: names in
                ' ORDINAL_POSITION order, comma-separated, with no leading comma on the first.
                .AppendLine("Exec pfSyncPOS_AcCSMDelete")
                Dim currentCount As Integer = 1
                For Each parameterRow In dtPOSCSMDelete.Select("", "ORDINAL_POSITION")
                    If currentCount = 1 Then
                        .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                    End If
                    currentCount += 1
                Next
            End With

            Dim currentSmartCommand As SmartCommand
            Dim currentStringBuilder1 As New StringBuilder

            currentSmartCommand = New SmartCommand(currentStringBuilder.ToString)

            With currentSmartCommand
                ' Values come from the log row's columns whose names match parameters.
                For Each parameterRow In dtPOSCSMDelete.Select("", "ORDINAL_POSITION")
                    Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                    If dr.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                        .SetParameter(currentParameter, dr(currentParameter))
                    End If
                Next
                ' Only the three identity values are stamped; no sync dates and no backup flag are
                ' set for a delete.
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                currentStringBuilder1.AppendLine(.GenerateScript(False))
            End With

            ' Each log row is sent as its own command, one delete call per row.
            Dim currentFinalSmartCommand As New SmartCommand(currentStringBuilder1.ToString)
            ' Errors go into erscMaster and are checked before the log update below.
            Dim iErrCountBefore As Integer = erscMaster.Count
            currentFinalSmartCommand.ExecuteNonQueryCommand(erscMaster)

            ' The log update runs only when the delete call added nothing to erscMaster.
            If erscMaster.Count = iErrCountBefore Then
                ' Comparing with the count taken before the call, rather than testing for zero,
                ' lets the update run even when erscMaster already holds errors from earlier steps
                ' or earlier log rows.
                Dim cmdSelectUpdate1 As New SmartSQLClientCommand("EXEC pfAcPosQuotationDeletedLogUpdate @DocumentNo#s ")
                ' The log entry is picked by the same DocumentNo that was sent to the delete call.
                cmdSelectUpdate1.SetParameter("DocumentNo", strDocumentNo)
                Dim dtDeletedLogUpdate As DataTable
                dtDeletedLogUpdate = cmdSelectUpdate1.ExecuteDataTable(e)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Backs up audit rows one per command with pfSyncPOS_AcAuditTrackAddNewUpdateExists and marks
    ''' each sent row by its RecordID. As in DoBackup_AcCSM, nothing is sent if erscMaster holds
    ''' errors once the select has run. Unlike it, there are no child tables, so each batch is a
    ''' single call.
    ''' </summary>
    Private Sub DoBackup_AcAuditTrack(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrack..."))

        Dim e As New SmartAccErrMsgList

        Dim cmdSelect As New SmartSQLClientCommand("EXEC pfSyncBackupAcAuditTrackSelect ")

        Dim dtSource As DataTable
        ' Select errors are copied into erscMaster, which the check below then sees as non-empty.
        dtSource = cmdSelect.ExecuteDataTable(e)
        If e.Count > 0 Then
            erscMaster.Add(e.Text)
        End If

        If erscMaster.Count = 0 Then

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar is reset and sized to the audit row count, so it restarts from zero instead
            ' of going on from an earlier step.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSource.Rows.Count)

            Dim iCount As Integer = 0
            Dim iCountMax As Integer = dtSource.Rows.Count

            ' With no pending audit rows the method returns before fetching the parameter list.
            If iCountMax = 0 Then
                Exit Sub
            End If

            Dim dtAuditTrackAddNewUpdateExists As DataTable
            ' One parameter list, fetched once and reused for every audit row; any fetch error
            ' ends the method before sending.
            dtAuditTrackAddNewUpdateExists = GetServerStoredProcParameters("pfSyncPOS_AcAuditTrackAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            For Each dr As DataRow In dtSource.Rows

                iCount += 1

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrack [{0}/{1}]...", iCount.ToString, iCountMax.ToString))

                Application.DoEvents()

                Dim currentStringBuilder As StringBuilder

                Dim currentSmartCommand As SmartCommand
                currentStringBuilder = New StringBuilder
                With currentStringBuilder
                    .AppendLine("Exec pfSyncPOS_AcAuditTrackAddNewUpdateExists ")
                    Dim currentCount As Integer = 1
                    ' Placeholders are joined in ORDINAL_POSITION order exactly as in the document
                    ' backup.
                    For Each parameterRow In dtAuditTrackAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                        If currentCount = 1 Then
                            .Append(String.Format("{0}", parameterRow("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", parameterRow("SmartCommandParam").ToString()))
                        End If
                        currentCount += 1
                    Next
                End With

                ' Here docStringBuilder holds only this one audit call, so each audit row is sent
                ' as its own batch.
                Dim docStringBuilder As New StringBuilder
                currentSmartCommand = New SmartCommand(currentStringBuilder.ToString)

                With currentSmartCommand
                    For Each parameterRow In dtAuditTrackAddNewUpdateExists.Select("", "ORDINAL_POSITION")
                        Dim currentParameter As String = parameterRow("PARAMETER_NAME_ONLY").ToString()
                        ' Only parameters that match a column of the audit row get a value from
                        ' that row.
                        If dr.Table.Columns.IndexOf(parameterRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(currentParameter, dr(currentParameter))
                        End If
                    Next
                    ' The same fixed sync values are stamped as for sales documents, including
                    ' IsBackupSync "Y" and the local Now.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    docStringBuilder.AppendLine(.GenerateScript(False))

                    ' e1 is created per row, so one row's errors are not carried into the next.
                    Dim e1 As New SmartAccErrMsgList

                    Try
                        Dim currentFinalSmartCommand As SmartCommand
                        currentFinalSmartCommand = New SmartCommand(docStringBuilder.ToString)
                        ' Send errors go into e1 first, so one failed row does not stop the marking
                        ' of later rows.
                        currentFinalSmartCommand.ExecuteNonQueryCommand(e1)
                        If e1.Count > 0 Then erscMaster.Add(e1.Text)

                        If e1.Count = 0 Then
                            Dim cmd As New SqlCommand
                            cmd.CommandType = CommandType.Text
                            ' Marking sets BackupSyncDate from the database clock with GETDATE(),
                            ' while the sent call carried BackupSyncDate from the local Now, so
                            ' the two values can differ.
                            cmd.CommandText = "UPDATE AcAuditTrack SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID "

                            Using cmd

                                ' Convert.ToInt64 throws if RecordID is DBNull or not numeric; the
                                ' Catch below records that for this row, and the loop goes on to
                                ' the next.
                                cmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(dr("RecordID"))

                                ' Result waits for the update to finish, and the returned list
                                ' replaces e1 before it is checked.
                                e1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                                If e1.Count > 0 Then
                                    erscMaster.Add(e1.Text)
                                End If

                            End Using

                        End If

                    Catch ex As Exception
                        ' The exception text is added to e1 and copied into erscMaster, and the
                        ' loop goes on to the next audit row.
                        e1.Add(ex.ToString)
                        erscMaster.Add(e1.Text)
                    End Try

                End With

            Next

        End If
    End Sub

End Class
