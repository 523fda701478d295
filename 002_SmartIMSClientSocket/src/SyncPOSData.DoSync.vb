Imports RemObjects.SDK
Imports SmartAccLibrary

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "DoBackup..."

    ''' <summary>
    ''' Copies every row returned by pfSyncBackupAcCSMRazerDirectPaymentLinkSelect into
    ''' pfSyncPOS_AcCSMRazerDirectPaymentLinkAddNewUpdateExists, then marks the local row by
    ''' invoiceId with IsBackupSync = 'Y'. Failures are not thrown to the caller. They are appended
    ''' to erscMaster, which is passed ByRef, so the caller sees the messages gathered here together
    ''' with any gathered before.
    ''' </summary>
    Private Sub DoBackup_AcCSMRazerDirectPaymentLink(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerDirectPaymentLink..."))

        Dim erscTemp As New SmartAccErrMsgList

        ' The select gets its own error list so that its messages can be copied into erscMaster as
        ' one text block.
        Dim cmdRs As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMRazerDirectPaymentLinkSelect ")
        Dim dtRs As DataTable = cmdRs.ExecuteDataTable(erscTemp)
        If erscTemp.Count <> 0 Then erscMaster.Add(erscTemp.Text)
        ' This tests erscMaster, not erscTemp. The method therefore also stops when the caller
        ' passed in a list that already holds errors, and then no row is copied even if the select
        ' succeeded.
        If erscMaster.Count <> 0 Then Exit Sub

        ' The bar is reset and sized before the empty check. With zero rows it is left at position
        ' 0 of maximum 0.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRs.Rows.Count)

        Dim xCounter As Integer = 0
        Dim xCount As Integer = dtRs.Rows.Count
        ' With no rows there is nothing to copy, and the parameter lookup below is skipped as
        ' well.
        If xCount = 0 Then Exit Sub

        ' The target procedure's parameter list is fetched once and reused for every row. Its rows
        ' must carry the ORDINAL_POSITION, SmartCommandParam and PARAMETER_NAME_ONLY columns that
        ' the loops below read. A failure here stops the method before any row is touched.
        Dim dtParams As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMRazerDirectPaymentLinkAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dtRs.Rows
            ' xCounter is 1-based, so with 10 rows the label reads [1/10] up to [10/10].
            xCounter += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerDirectPaymentLink [{0}/{1}]...", xCounter.ToString, xCount.ToString))
            ' DoEvents lets the window process pending messages between rows, because each row is
            ' handled synchronously inside this loop.
            System.Windows.Forms.Application.DoEvents()

            ' Builds the call text: the procedure name on its own line, then the SmartCommandParam
            ' values joined by commas in ORDINAL_POSITION order. With three parameters holding a,
            ' b and c, the second line reads "a,b,c".
            Dim sbSQLX As New System.Text.StringBuilder
            With sbSQLX
                .AppendLine("Exec pfSyncPOS_AcCSMRazerDirectPaymentLinkAddNewUpdateExists ")
                Dim intX As Integer = 1
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    ' intX only decides whether a leading comma is written. It is 1 for the first
                    ' parameter and counts up after that.
                    If intX = 1 Then
                        .Append(String.Format("{0}", drParam.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drParam.Item("SmartCommandParam").ToString))
                    End If
                    intX += 1
                Next
            End With

            Dim sbSQL As New System.Text.StringBuilder
            Dim cmd As New SmartCommand(sbSQLX.ToString)
            With cmd
                ' Only parameters whose bare name matches a column of the current row take a value
                ' from that row. A parameter with no matching column is skipped here.
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    Dim strParamName As String = drParam.Item("PARAMETER_NAME_ONLY").ToString
                    If dr.Table.Columns.IndexOf(drParam.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(strParamName, dr.Item(strParamName))
                    End If
                Next
                ' These sync fields are set for every row, whatever the source row holds: today's
                ' date, the current time, this client socket, location and terminal, the backup
                ' flag and its time.
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)
                ' GenerateScript(False) turns the command and its parameters into a script. That
                ' script text is what cmdBA runs below.
                sbSQL.AppendLine(.GenerateScript(False))
            End With

            ' Each row has its own error list. A failure on one row is recorded in erscMaster and
            ' the loop moves on to the next row instead of stopping.
            Dim erscTemp2 As New SmartAccErrMsgList
            Try
                Dim cmdBA As New SmartCommand(sbSQL.ToString)
                cmdBA.ExecuteNonQueryCommand(erscTemp2)
                If erscTemp2.Count <> 0 Then erscMaster.Add(erscTemp2.Text)
                ' The local row is marked only after the copy reported no errors. A row whose copy
                ' failed keeps its old IsBackupSync value.
                If erscTemp2.Count = 0 Then
                    Using sqlCommand As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMRazerDirectPaymentLink SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE invoiceId = @invoiceId "}
                        ' invoiceId is sent as NVarChar text taken through ToString, so a DBNull
                        ' value becomes an empty string.
                        sqlCommand.Parameters.Add("@invoiceId", SqlDbType.NVarChar).Value = dr.Item("invoiceId").ToString
                        ' .Result waits for the asynchronous update to finish before the next row
                        ' starts. The list it returns replaces erscTemp2.
                        erscTemp2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommand).Result
                        If erscTemp2.Count > 0 Then
                            erscMaster.Add(erscTemp2.Text)
                        End If
                    End Using
                End If
            Catch ex As Exception
                ' Any exception raised while building, copying or marking the row, including one
                ' surfacing from .Result, is turned into text and added to erscMaster, and the
                ' loop continues.
                erscTemp2.Add(ex.ToString)
                erscMaster.Add(erscTemp2.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Follows the same flow for AcCSMRazerMerchantServices. Rows from
    ''' pfSyncBackupAcCSMRazerMerchantServicesSelect go to
    ''' pfSyncPOS_AcCSMRazerMerchantServicesAddNewUpdateExists, and each copied row is then marked
    ''' by DocumentNo alone.
    ''' </summary>
    Private Sub DoBackup_AcCSMRazerMerchantServices(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerMerchantServices..."))

        Dim erscTemp As New SmartAccErrMsgList

        Dim cmdRs As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMRazerMerchantServicesSelect ")
        Dim dtRs As DataTable = cmdRs.ExecuteDataTable(erscTemp)
        If erscTemp.Count <> 0 Then erscMaster.Add(erscTemp.Text)
        ' The method stops if erscMaster holds any message, whether it came from this select or
        ' from an earlier step.
        If erscMaster.Count <> 0 Then Exit Sub

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the row count, so one step per row brings the bar exactly to full.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRs.Rows.Count)

        Dim xCounter As Integer = 0
        Dim xCount As Integer = dtRs.Rows.Count
        If xCount = 0 Then Exit Sub

        ' The parameter list must be read before the loop, because both the call text and the
        ' parameter values depend on it.
        Dim dtParams As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMRazerMerchantServicesAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dtRs.Rows
            xCounter += 1
            ' The position is read back from the control and increased by one, so the bar depends
            ' on the reset to 0 above.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerMerchantServices [{0}/{1}]...", xCounter.ToString, xCount.ToString))
            System.Windows.Forms.Application.DoEvents()

            Dim sbSQLX As New System.Text.StringBuilder
            With sbSQLX
                .AppendLine("Exec pfSyncPOS_AcCSMRazerMerchantServicesAddNewUpdateExists ")
                Dim intX As Integer = 1
                ' The parameter order comes from ORDINAL_POSITION, so the call text follows the
                ' procedure's declared order, not the order of the select's columns.
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    If intX = 1 Then
                        .Append(String.Format("{0}", drParam.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drParam.Item("SmartCommandParam").ToString))
                    End If
                    intX += 1
                Next
            End With

            Dim sbSQL As New System.Text.StringBuilder
            Dim cmd As New SmartCommand(sbSQLX.ToString)
            With cmd
                ' Values are matched by column name, so a column of the selected row that is not a
                ' parameter of the target procedure is never sent.
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    Dim strParamName As String = drParam.Item("PARAMETER_NAME_ONLY").ToString
                    If dr.Table.Columns.IndexOf(drParam.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(strParamName, dr.Item(strParamName))
                    End If
                Next
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                ' The copy carries IsBackupSync 'Y' and the local time, while the local mark below
                ' uses the server's GETDATE().
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)
                sbSQL.AppendLine(.GenerateScript(False))
            End With

            Dim erscTemp2 As New SmartAccErrMsgList
            Try
                Dim cmdBA As New SmartCommand(sbSQL.ToString)
                ' ExecuteNonQueryCommand reports failure through erscTemp2, not by throwing. The
                ' count checked next decides whether the mark runs.
                cmdBA.ExecuteNonQueryCommand(erscTemp2)
                If erscTemp2.Count <> 0 Then erscMaster.Add(erscTemp2.Text)
                If erscTemp2.Count = 0 Then
                    ' The mark is keyed on DocumentNo only, so every local
                    ' AcCSMRazerMerchantServices row sharing that DocumentNo is marked together.
                    Using sqlCommand As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMRazerMerchantServices SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "}
                        sqlCommand.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr.Item("DocumentNo").ToString
                        erscTemp2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommand).Result
                        If erscTemp2.Count > 0 Then
                            erscMaster.Add(erscTemp2.Text)
                        End If
                    End Using
                End If
            Catch ex As Exception
                ' The exception text is added to this row's list before that list is copied into
                ' erscMaster.
                erscTemp2.Add(ex.ToString)
                erscMaster.Add(erscTemp2.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Copies AcCSMSurveyResult rows in the same way. Rows from pfSyncBackupAcCSMSurveyResultSelect
    ''' go to pfSyncPOS_AcCSMSurveyResultAddNewUpdateExists, and each is marked by the pair
    ''' DocumentNo and ItemNo.
    ''' </summary>
    Private Sub DoBackup_AcCSMSurveyResult(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMSurveyResult..."))

        Dim erscTemp As New SmartAccErrMsgList

        Dim cmdRs As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMSurveyResultSelect ")
        Dim dtRs As DataTable = cmdRs.ExecuteDataTable(erscTemp)
        If erscTemp.Count <> 0 Then erscMaster.Add(erscTemp.Text)
        ' An error from the select, or one passed in by the caller, ends the method here.
        If erscMaster.Count <> 0 Then Exit Sub

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRs.Rows.Count)

        Dim xCounter As Integer = 0
        Dim xCount As Integer = dtRs.Rows.Count
        If xCount = 0 Then Exit Sub

        ' If the parameter lookup adds an error, the loop never starts, so no survey row is copied
        ' or marked.
        Dim dtParams As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMSurveyResultAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dtRs.Rows
            xCounter += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMSurveyResult [{0}/{1}]...", xCounter.ToString, xCount.ToString))
            ' The label and bar are updated before the row is copied, so after a failure they show
            ' the row that failed.
            System.Windows.Forms.Application.DoEvents()

            Dim sbSQLX As New System.Text.StringBuilder
            With sbSQLX
                .AppendLine("Exec pfSyncPOS_AcCSMSurveyResultAddNewUpdateExists ")
                Dim intX As Integer = 1
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    If intX = 1 Then
                        .Append(String.Format("{0}", drParam.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drParam.Item("SmartCommandParam").ToString))
                    End If
                    intX += 1
                Next
            End With

            Dim sbSQL As New System.Text.StringBuilder
            Dim cmd As New SmartCommand(sbSQLX.ToString)
            With cmd
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    Dim strParamName As String = drParam.Item("PARAMETER_NAME_ONLY").ToString
                    ' The parameter name is looked up as a column name, so a parameter missing
                    ' from the select gets no row value.
                    If dr.Table.Columns.IndexOf(drParam.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(strParamName, dr.Item(strParamName))
                    End If
                Next
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)
                sbSQL.AppendLine(.GenerateScript(False))
            End With

            Dim erscTemp2 As New SmartAccErrMsgList
            Try
                Dim cmdBA As New SmartCommand(sbSQL.ToString)
                ' The generated script runs as one command holding this row's single procedure
                ' call.
                cmdBA.ExecuteNonQueryCommand(erscTemp2)
                If erscTemp2.Count <> 0 Then erscMaster.Add(erscTemp2.Text)
                If erscTemp2.Count = 0 Then
                    ' Both DocumentNo and ItemNo must match, which limits the mark to the lines of
                    ' that document with this item number.
                    Using sqlCommand As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMSurveyResult SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND ItemNo = @ItemNo "}
                        sqlCommand.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr.Item("DocumentNo").ToString
                        ' Convert.ToInt32 throws when ItemNo is DBNull or not numeric. The Catch
                        ' below records that, but the copy has already run by then, so that row is
                        ' copied yet left unmarked.
                        sqlCommand.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("ItemNo"))
                        erscTemp2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommand).Result
                        If erscTemp2.Count > 0 Then
                            erscMaster.Add(erscTemp2.Text)
                        End If
                    End Using
                End If
            Catch ex As Exception
                erscTemp2.Add(ex.ToString)
                erscMaster.Add(erscTemp2.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Copies AcDeliveryOrderStatusHistory rows. Rows from
    ''' pfSyncBackupAcDeliveryOrderStatusHistorySelect go to
    ''' pfSyncPOS_AcDeliveryOrderStatusHistoryAddNewUpdateExists, and each copied row is marked by
    ''' AcDeliveryOrderStatusHistoryID.
    ''' </summary>
    Private Sub DoBackup_AcDeliveryOrderStatusHistory(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcDeliveryOrderStatusHistory..."))

        Dim erscTemp As New SmartAccErrMsgList

        Dim cmdRs As New SmartSQLClientCommand("EXEC pfSyncBackupAcDeliveryOrderStatusHistorySelect ")
        Dim dtRs As DataTable = cmdRs.ExecuteDataTable(erscTemp)
        If erscTemp.Count <> 0 Then erscMaster.Add(erscTemp.Text)
        ' Errors already present in erscMaster also prevent this table from being copied.
        If erscMaster.Count <> 0 Then Exit Sub

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRs.Rows.Count)

        Dim xCounter As Integer = 0
        Dim xCount As Integer = dtRs.Rows.Count
        ' The bar has already been sized to zero when this exit is taken.
        If xCount = 0 Then Exit Sub

        ' The procedure name given here must match the one written into the call text below, or
        ' the parameters will not fit the call.
        Dim dtParams As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcDeliveryOrderStatusHistoryAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dtRs.Rows
            xCounter += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcDeliveryOrderStatusHistory [{0}/{1}]...", xCounter.ToString, xCount.ToString))
            System.Windows.Forms.Application.DoEvents()

            Dim sbSQLX As New System.Text.StringBuilder
            With sbSQLX
                .AppendLine("Exec pfSyncPOS_AcDeliveryOrderStatusHistoryAddNewUpdateExists ")
                Dim intX As Integer = 1
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    If intX = 1 Then
                        .Append(String.Format("{0}", drParam.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drParam.Item("SmartCommandParam").ToString))
                    End If
                    intX += 1
                Next
            End With

            Dim sbSQL As New System.Text.StringBuilder
            Dim cmd As New SmartCommand(sbSQLX.ToString)
            With cmd
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    Dim strParamName As String = drParam.Item("PARAMETER_NAME_ONLY").ToString
                    If dr.Table.Columns.IndexOf(drParam.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(strParamName, dr.Item(strParamName))
                    End If
                Next
                ' These fixed values are set after the row values have been copied from matching
                ' columns.
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)
                sbSQL.AppendLine(.GenerateScript(False))
            End With

            Dim erscTemp2 As New SmartAccErrMsgList
            Try
                Dim cmdBA As New SmartCommand(sbSQL.ToString)
                cmdBA.ExecuteNonQueryCommand(erscTemp2)
                ' Copy errors go to erscMaster, and the mark below is then skipped for this row.
                If erscTemp2.Count <> 0 Then erscMaster.Add(erscTemp2.Text)
                If erscTemp2.Count = 0 Then
                    Using sqlCommand As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcDeliveryOrderStatusHistory SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcDeliveryOrderStatusHistoryID = @AcDeliveryOrderStatusHistoryID "}
                        ' The ID is sent as NVarChar text through ToString, whatever type the
                        ' selected column has.
                        sqlCommand.Parameters.Add("@AcDeliveryOrderStatusHistoryID", SqlDbType.NVarChar).Value = dr.Item("AcDeliveryOrderStatusHistoryID").ToString
                        erscTemp2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommand).Result
                        If erscTemp2.Count > 0 Then
                            erscMaster.Add(erscTemp2.Text)
                        End If
                    End Using
                End If
            Catch ex As Exception
                ' The caught exception ends the handling of this row only. The next iteration
                ' starts with a fresh error list.
                erscTemp2.Add(ex.ToString)
                erscMaster.Add(erscTemp2.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Copies AcHomeDeliveryServiceDocNo rows. Rows from
    ''' pfSyncBackupAcHomeDeliveryServiceDocNoSelect go to
    ''' pfSyncPOS_AcHomeDeliveryServiceDocNoAddNewUpdateExists, and each copied row is marked by
    ''' AcHomeDeliveryServiceOrderMGUID together with DocumentNo.
    ''' </summary>
    Private Sub DoBackup_AcHomeDeliveryServiceDocNo(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceDocNo..."))

        Dim erscTemp As New SmartAccErrMsgList

        Dim cmdRs As New SmartSQLClientCommand("EXEC pfSyncBackupAcHomeDeliveryServiceDocNoSelect ")
        Dim dtRs As DataTable = cmdRs.ExecuteDataTable(erscTemp)
        If erscTemp.Count <> 0 Then erscMaster.Add(erscTemp.Text)
        ' The method exits if erscMaster holds any message at this point.
        If erscMaster.Count <> 0 Then Exit Sub

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRs.Rows.Count)

        Dim xCounter As Integer = 0
        Dim xCount As Integer = dtRs.Rows.Count
        If xCount = 0 Then Exit Sub

        ' A failed lookup adds its message to erscMaster directly, which the check on the next
        ' line catches.
        Dim dtParams As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcHomeDeliveryServiceDocNoAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dtRs.Rows
            xCounter += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceDocNo [{0}/{1}]...", xCounter.ToString, xCount.ToString))
            ' DoEvents runs once per row, after the progress text for that row is set.
            System.Windows.Forms.Application.DoEvents()

            Dim sbSQLX As New System.Text.StringBuilder
            With sbSQLX
                ' The trailing space and the line break keep the procedure name apart from the
                ' comma-separated parameter text that follows.
                .AppendLine("Exec pfSyncPOS_AcHomeDeliveryServiceDocNoAddNewUpdateExists ")
                Dim intX As Integer = 1
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    If intX = 1 Then
                        .Append(String.Format("{0}", drParam.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drParam.Item("SmartCommandParam").ToString))
                    End If
                    intX += 1
                Next
            End With

            Dim sbSQL As New System.Text.StringBuilder
            Dim cmd As New SmartCommand(sbSQLX.ToString)
            With cmd
                For Each drParam In dtParams.Select("", "ORDINAL_POSITION")
                    Dim strParamName As String = drParam.Item("PARAMETER_NAME_ONLY").ToString
                    ' A parameter missing from the selected columns is passed over without raising
                    ' an error.
                    If dr.Table.Columns.IndexOf(drParam.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(strParamName, dr.Item(strParamName))
                    End If
                Next
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)
                sbSQL.AppendLine(.GenerateScript(False))
            End With

            Dim erscTemp2 As New SmartAccErrMsgList
            Try
                Dim cmdBA As New SmartCommand(sbSQL.ToString)
                ' If this call throws rather than reporting through erscTemp2, the Catch records
                ' the exception and the mark below is skipped.
                cmdBA.ExecuteNonQueryCommand(erscTemp2)
                If erscTemp2.Count <> 0 Then erscMaster.Add(erscTemp2.Text)
                If erscTemp2.Count = 0 Then
                    ' Both the order GUID and DocumentNo must match for a local row to be marked.
                    Using sqlCommand As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcHomeDeliveryServiceDocNo SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcHomeDeliveryServiceOrderMGUID = @AcHomeDeliveryServiceOrderMGUID AND DocumentNo = @DocumentNo "}
                        ' The GUID key is sent as NVarChar text obtained through ToString.
                        sqlCommand.Parameters.Add("@AcHomeDeliveryServiceOrderMGUID", SqlDbType.NVarChar).Value = dr.Item("AcHomeDeliveryServiceOrderMGUID").ToString
                        sqlCommand.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr.Item("DocumentNo").ToString
                        ' The row is marked only after this update completes, and any error it
                        ' returns goes to erscMaster.
                        erscTemp2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommand).Result
                        If erscTemp2.Count > 0 Then
                            erscMaster.Add(erscTemp2.Text)
                        End If
                    End Using
                End If
            Catch ex As Exception
                ' The exception text joins this row's messages, and the whole block is added to
                ' erscMaster as one entry.
                erscTemp2.Add(ex.ToString)
                erscMaster.Add(erscTemp2.Text)
            End Try
        Next
    End Sub


#End Region

End Class
