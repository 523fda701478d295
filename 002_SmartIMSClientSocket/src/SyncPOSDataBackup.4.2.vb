' Copies rows of five local tables to the server as a backup, then flags each copied row locally.
' Each DoBackup_ routine follows the same path. A local select procedure returns the rows to send,
' and the server's parameter list for the matching add-or-update procedure is fetched once. Every
' row then becomes a parameterised EXEC script run through SmartCommand, and only when that call
' reports no errors is the local row updated with IsBackupSync = 'Y' and the database time,
' matched on that table's key columns. Errors from every stage accumulate in the caller's
' erscMaster, which also gates each routine, while the shared progress bar and label helpers
' report progress.
Imports System.Text
Imports System.Runtime.InteropServices
Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports System.Data.SqlClient
Imports SmartAccLibrary

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "Local"

#Region "Variable"

#End Region

#Region "Master"

#Region "BackupSyncAcCSMPaymentSettle"

    ''' <summary>
    ''' Backs up AcCSMPaymentSettle rows. Because erscMaster is passed ByRef and tested right after
    ''' the select, messages left in it by an earlier routine make this one run its select and then
    ''' do nothing more, so the order in which the caller runs the routines decides what a single
    ''' failure skips.
    ''' </summary>
    Private Sub DoBackup_AcCSMPaymentSettle(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMPaymentSettle..."))

        Dim ersc As New SmartAccErrMsgList
        Dim sqlclientcmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMPaymentSettleSelect ")
        ' The select reports into ersc, which is copied into erscMaster for the guard below.
        Dim dtBackup As DataTable = sqlclientcmd.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then
            erscMaster.Add(ersc.Text)
        End If

        ' Tests the shared list rather than ersc, so an error from an earlier routine in the same
        ' run stops this table as surely as a failed select does.
        If erscMaster.Count = 0 Then
            ' The bar is reset to 0 with a maximum equal to the row count, so 10 selected rows
            ' give a range of 0 to 10 advanced by one step per row.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBackup.Rows.Count)

            Dim iLoopCtr As Integer = 0
            Dim iLoopCount As Integer = dtBackup.Rows.Count
            ' Returns before fetching parameter metadata, so an empty result makes no server call
            ' and the label keeps the plain starting text.
            If iLoopCount = 0 Then Exit Sub


            ' Parameter metadata for the server procedure is read once per table and reused for
            ' every row; its rows supply ORDINAL_POSITION, SmartCommandParam and
            ' PARAMETER_NAME_ONLY, which the loop below reads.
            Dim dtParam As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcCSMPaymentSettleAddNewUpdateExists", erscMaster)
            ' Without metadata no row can be scripted, so a failure here abandons the whole table
            ' rather than each row.
            If erscMaster.Count > 0 Then Exit Sub
            For Each rowMaster As DataRow In dtBackup.Rows
                ' iLoopCtr is 1-based, so with 10 rows the label reads [1/10] for the first row
                ' and [10/10] for the last.
                iLoopCtr = iLoopCtr + 1
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMPaymentSettle [{0}/{1}]...", iLoopCtr.ToString, iLoopCount.ToString))
                ' The per-row database work below blocks the calling thread; DoEvents pumps
                ' pending window messages first so the bar and label updates can repaint between
                ' rows.
                Application.DoEvents()

                ' Builds the call text: the procedure name on its own line, then each
                ' SmartCommandParam value in ORDINAL_POSITION order joined by commas. With three
                ' parameter rows holding P1, P2 and P3 the second line is P1,P2,P3; the iParamLoop
                ' test keeps a comma off the first item. The text depends only on dtParam, so it
                ' is the same for every row.
                Dim sbSynCommand As New StringBuilder
                With sbSynCommand
                    .AppendLine("Exec pfSyncPOS_AcCSMPaymentSettleAddNewUpdateExists ")
                    Dim iParamLoop As Integer = 1
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If iParamLoop = 1 Then
                            .Append(String.Format("{0}", rowParam("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowParam("SmartCommandParam").ToString))
                        End If
                        iParamLoop = iParamLoop + 1
                    Next
                End With

                Dim sbSmartClientSQL As New StringBuilder
                Dim scmd As New SmartCommand(sbSynCommand.ToString)
                With scmd
                    ' Only parameters whose bare name matches a column of the selected row take a
                    ' value from that row; a parameter with no matching column is not set here,
                    ' and extra columns in the row are ignored.
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim sParameterName As String = rowParam("PARAMETER_NAME_ONLY").ToString
                        If rowMaster.Table.Columns.IndexOf(rowParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(sParameterName, rowMaster(sParameterName))
                        End If
                    Next
                    ' These sync fields are set for every row whatever the select returned:
                    ' today's date and current time, this client's socket, location and terminal
                    ' IDs, and the backup flag with its timestamp.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' sbSmartClientSQL is created anew for each row, so the script run below holds
                    ' this row's command only.
                    sbSmartClientSQL.AppendLine(scmd.GenerateScript(False))

                    Dim erscDataClient As New SmartAccErrMsgList
                    Try
                        Dim sc As New SmartCommand(sbSmartClientSQL.ToString)
                        ' Server errors go into this row's list first and are then copied into
                        ' erscMaster, so one failed row does not make later rows skip the local
                        ' mark below.
                        sc.ExecuteNonQueryCommand(erscDataClient)
                        If erscDataClient.Count > 0 Then erscMaster.Add(erscDataClient.Text)

                        ' The local flag is written only after a clean server call, so a row the
                        ' server rejected is not marked and its error is already in erscMaster.
                        If erscDataClient.Count = 0 Then
                            ' The local row is found by DocumentNo, AcPaymentCode, CardNo and
                            ' TransactionDate together; GETDATE() stamps the database's clock, not
                            ' the Now value sent to the server in the script.
                            Using sqlcmd As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMPaymentSettle SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND AcPaymentCode = @AcPaymentCode AND CardNo = @CardNo AND TransactionDate = @TransactionDate "}
                                With sqlcmd
                                    .Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = rowMaster("DocumentNo").ToString
                                    .Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = rowMaster("AcPaymentCode").ToString
                                    .Parameters.Add("@CardNo", SqlDbType.NVarChar).Value = rowMaster("CardNo").ToString
                                    ' Convert.ToDateTime throws on a DBNull TransactionDate; the
                                    ' Catch below then records the error and the loop moves on to
                                    ' the next row.
                                    .Parameters.Add("@TransactionDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowMaster("TransactionDate"))
                                    ' Reading Result waits for the asynchronous update to finish,
                                    ' so rows are processed strictly one after another; the
                                    ' returned list replaces erscDataClient.
                                    erscDataClient = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                                    If erscDataClient.Count > 0 Then
                                        erscMaster.Add(erscDataClient.Text)
                                    End If
                                End With
                            End Using
                        End If


                    Catch ex As Exception
                        ' Exceptions from the server call or the local flag update are recorded
                        ' with their full text and the loop continues, so one bad row does not
                        ' stop the rest of the table.
                        erscDataClient.Add(ex.ToString)
                        erscMaster.Add(erscDataClient.Text)
                    End Try
                End With
            Next
        End If
    End Sub

#End Region

#Region "BackupSyncAcCSMRazerDirectPaymentLink"

    ''' <summary>
    ''' Backs up AcCSMRazerDirectPaymentLink rows by the same flow as the payment settle routine;
    ''' apart from the procedure names, only the key used for the local flag update differs.
    ''' </summary>
    Private Sub DoBackup_AcCSMRazerDirectPaymentLink(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerDirectPaymentLink..."))

        Dim ersc As New SmartAccErrMsgList
        Dim sqlclientcmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMRazerDirectPaymentLinkSelect ")
        Dim dtBackup As DataTable = sqlclientcmd.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then
            erscMaster.Add(ersc.Text)
        End If

        ' Any message already in erscMaster, from this select or an earlier routine, skips the
        ' rest of this table.
        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBackup.Rows.Count)

            Dim iLoopCtr As Integer = 0
            Dim iLoopCount As Integer = dtBackup.Rows.Count
            ' An empty result ends the routine before any server call is made.
            If iLoopCount = 0 Then Exit Sub


            ' Server parameter metadata is fetched once here and drives both the call text and the
            ' values set for each row.
            Dim dtParam As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcCSMRazerDirectPaymentLinkAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each rowMaster As DataRow In dtBackup.Rows
                iLoopCtr = iLoopCtr + 1
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerDirectPaymentLink [{0}/{1}]...", iLoopCtr.ToString, iLoopCount.ToString))
                ' Lets the form repaint the progress update before the blocking work for this row.
                Application.DoEvents()

                Dim sbSynCommand As New StringBuilder
                With sbSynCommand
                    .AppendLine("Exec pfSyncPOS_AcCSMRazerDirectPaymentLinkAddNewUpdateExists ")
                    Dim iParamLoop As Integer = 1
                    ' Joins the SmartCommandParam values in ORDINAL_POSITION order with commas
                    ' after the procedure name.
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If iParamLoop = 1 Then
                            .Append(String.Format("{0}", rowParam("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowParam("SmartCommandParam").ToString))
                        End If
                        iParamLoop = iParamLoop + 1
                    Next
                End With

                Dim sbSmartClientSQL As New StringBuilder
                Dim scmd As New SmartCommand(sbSynCommand.ToString)
                With scmd
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim sParameterName As String = rowParam("PARAMETER_NAME_ONLY").ToString
                        ' A row value is used only when the selected row has a column named like
                        ' the bare parameter.
                        If rowMaster.Table.Columns.IndexOf(rowParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(sParameterName, rowMaster(sParameterName))
                        End If
                    Next
                    ' Fixed sync fields are added for every row, whether or not the select
                    ' returned columns of those names.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sbSmartClientSQL.AppendLine(scmd.GenerateScript(False))

                    Dim erscDataClient As New SmartAccErrMsgList
                    Try
                        Dim sc As New SmartCommand(sbSmartClientSQL.ToString)
                        sc.ExecuteNonQueryCommand(erscDataClient)
                        If erscDataClient.Count > 0 Then erscMaster.Add(erscDataClient.Text)

                        ' Marks the local row only when the server call left no errors.
                        If erscDataClient.Count = 0 Then
                            ' This table's local row is matched on invoiceId alone, so every local
                            ' row sharing that value is flagged together.
                            Using sqlcmd As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMRazerDirectPaymentLink SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE invoiceId = @invoiceId "}
                                With sqlcmd
                                    .Parameters.Add("@invoiceId", SqlDbType.NVarChar).Value = rowMaster("invoiceId").ToString
                                    ' Blocks until the update completes; any errors it returns are
                                    ' copied into erscMaster.
                                    erscDataClient = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                                    If erscDataClient.Count > 0 Then
                                        erscMaster.Add(erscDataClient.Text)
                                    End If
                                End With
                            End Using
                        End If


                    Catch ex As Exception
                        ' The exception text goes into erscMaster and the loop carries on with the
                        ' next row.
                        erscDataClient.Add(ex.ToString)
                        erscMaster.Add(erscDataClient.Text)
                    End Try
                End With
            Next
        End If
    End Sub

#End Region

#Region "BackupSyncAcCSMRazerMerchantServices"

    ''' <summary>
    ''' Backs up AcCSMRazerMerchantServices rows by the same select, script, execute and flag
    ''' sequence as the routines above.
    ''' </summary>
    Private Sub DoBackup_AcCSMRazerMerchantServices(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerMerchantServices..."))

        Dim ersc As New SmartAccErrMsgList
        Dim sqlclientcmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMRazerMerchantServicesSelect ")
        Dim dtBackup As DataTable = sqlclientcmd.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then
            erscMaster.Add(ersc.Text)
        End If

        ' Gate on the shared list: prior errors or a failed select leave this table untouched.
        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBackup.Rows.Count)

            Dim iLoopCtr As Integer = 0
            Dim iLoopCount As Integer = dtBackup.Rows.Count
            ' No selected rows means no metadata fetch and no server work for this table.
            If iLoopCount = 0 Then Exit Sub


            ' One metadata read serves every row of the table; an error here ends the routine at
            ' the next check.
            Dim dtParam As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcCSMRazerMerchantServicesAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each rowMaster As DataRow In dtBackup.Rows
                iLoopCtr = iLoopCtr + 1
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' The counter shown is 1-based against the total row count.
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMRazerMerchantServices [{0}/{1}]...", iLoopCtr.ToString, iLoopCount.ToString))
                Application.DoEvents()

                Dim sbSynCommand As New StringBuilder
                With sbSynCommand
                    .AppendLine("Exec pfSyncPOS_AcCSMRazerMerchantServicesAddNewUpdateExists ")
                    Dim iParamLoop As Integer = 1
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If iParamLoop = 1 Then
                            .Append(String.Format("{0}", rowParam("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowParam("SmartCommandParam").ToString))
                        End If
                        iParamLoop = iParamLoop + 1
                    Next
                End With

                Dim sbSmartClientSQL As New StringBuilder
                Dim scmd As New SmartCommand(sbSynCommand.ToString)
                With scmd
                    ' Row values fill only the parameters whose names match the selected row's
                    ' columns.
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim sParameterName As String = rowParam("PARAMETER_NAME_ONLY").ToString
                        If rowMaster.Table.Columns.IndexOf(rowParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(sParameterName, rowMaster(sParameterName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sbSmartClientSQL.AppendLine(scmd.GenerateScript(False))

                    Dim erscDataClient As New SmartAccErrMsgList
                    Try
                        Dim sc As New SmartCommand(sbSmartClientSQL.ToString)
                        sc.ExecuteNonQueryCommand(erscDataClient)
                        If erscDataClient.Count > 0 Then erscMaster.Add(erscDataClient.Text)

                        ' A row that failed on the server is not flagged locally.
                        If erscDataClient.Count = 0 Then
                            ' The local flag update matches on DocumentNo only, so all local rows
                            ' with that document number are marked at once.
                            Using sqlcmd As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMRazerMerchantServices SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "}
                                With sqlcmd
                                    .Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = rowMaster("DocumentNo").ToString
                                    erscDataClient = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                                    If erscDataClient.Count > 0 Then
                                        erscMaster.Add(erscDataClient.Text)
                                    End If
                                End With
                            End Using
                        End If


                    Catch ex As Exception
                        ' Records the exception and moves on, so later rows still get their
                        ' chance.
                        erscDataClient.Add(ex.ToString)
                        erscMaster.Add(erscDataClient.Text)
                    End Try
                End With
            Next
        End If
    End Sub

#End Region

#Region "BackupSyncAcCSMSurveyResult"

    ''' <summary>
    ''' Backs up AcCSMSurveyResult rows; the flow matches the other routines, with the local row
    ''' keyed on DocumentNo plus ItemNo.
    ''' </summary>
    Private Sub DoBackup_AcCSMSurveyResult(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMSurveyResult..."))

        Dim ersc As New SmartAccErrMsgList
        Dim sqlclientcmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMSurveyResultSelect ")
        Dim dtBackup As DataTable = sqlclientcmd.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then
            erscMaster.Add(ersc.Text)
        End If

        ' Runs the rest only when neither this select nor an earlier routine has recorded an
        ' error.
        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBackup.Rows.Count)

            Dim iLoopCtr As Integer = 0
            Dim iLoopCount As Integer = dtBackup.Rows.Count
            ' An empty select result ends the routine before any server call.
            If iLoopCount = 0 Then Exit Sub


            ' Metadata for the survey result procedure, read once and reused for each row.
            Dim dtParam As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcCSMSurveyResultAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each rowMaster As DataRow In dtBackup.Rows
                iLoopCtr = iLoopCtr + 1
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMSurveyResult [{0}/{1}]...", iLoopCtr.ToString, iLoopCount.ToString))
                ' Pumps window messages so progress is visible during the blocking per-row calls.
                Application.DoEvents()

                Dim sbSynCommand As New StringBuilder
                With sbSynCommand
                    .AppendLine("Exec pfSyncPOS_AcCSMSurveyResultAddNewUpdateExists ")
                    Dim iParamLoop As Integer = 1
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If iParamLoop = 1 Then
                            .Append(String.Format("{0}", rowParam("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowParam("SmartCommandParam").ToString))
                        End If
                        iParamLoop = iParamLoop + 1
                    Next
                End With

                Dim sbSmartClientSQL As New StringBuilder
                Dim scmd As New SmartCommand(sbSynCommand.ToString)
                With scmd
                    ' Values come from row columns whose names equal the bare parameter names;
                    ' others stay unset.
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim sParameterName As String = rowParam("PARAMETER_NAME_ONLY").ToString
                        If rowMaster.Table.Columns.IndexOf(rowParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(sParameterName, rowMaster(sParameterName))
                        End If
                    Next
                    ' Sync fields common to all rows: date, time, client identifiers and the
                    ' backup flag with its timestamp.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sbSmartClientSQL.AppendLine(scmd.GenerateScript(False))

                    Dim erscDataClient As New SmartAccErrMsgList
                    Try
                        Dim sc As New SmartCommand(sbSmartClientSQL.ToString)
                        sc.ExecuteNonQueryCommand(erscDataClient)
                        If erscDataClient.Count > 0 Then erscMaster.Add(erscDataClient.Text)

                        ' The local flag waits on a clean server result.
                        If erscDataClient.Count = 0 Then
                            ' Two columns identify the local row, so items of the same document
                            ' are flagged one at a time.
                            Using sqlcmd As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMSurveyResult SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND ItemNo = @ItemNo "}
                                With sqlcmd
                                    .Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = rowMaster("DocumentNo").ToString
                                    ' ItemNo goes through Convert.ToInt32, so a DBNull or
                                    ' non-numeric value throws, lands in the Catch and leaves that
                                    ' row unflagged.
                                    .Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(rowMaster("ItemNo"))
                                    erscDataClient = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                                    If erscDataClient.Count > 0 Then
                                        erscMaster.Add(erscDataClient.Text)
                                    End If
                                End With
                            End Using
                        End If


                    Catch ex As Exception
                        ' Logs the exception and continues with the next survey row.
                        erscDataClient.Add(ex.ToString)
                        erscMaster.Add(erscDataClient.Text)
                    End Try
                End With
            Next
        End If
    End Sub

#End Region

#Region "BackupSyncAcDeliveryOrderStatusHistory"

    ''' <summary>
    ''' Backs up AcDeliveryOrderStatusHistory rows by the same flow, with the local row keyed on its
    ''' AcDeliveryOrderStatusHistoryID.
    ''' </summary>
    Private Sub DoBackup_AcDeliveryOrderStatusHistory(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcDeliveryOrderStatusHistory..."))

        Dim ersc As New SmartAccErrMsgList
        Dim sqlclientcmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcDeliveryOrderStatusHistorySelect ")
        Dim dtBackup As DataTable = sqlclientcmd.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then
            erscMaster.Add(ersc.Text)
        End If

        ' Shared gate: any recorded error skips the rest of this table.
        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBackup.Rows.Count)

            Dim iLoopCtr As Integer = 0
            Dim iLoopCount As Integer = dtBackup.Rows.Count
            ' Exits before fetching metadata when there is nothing to back up.
            If iLoopCount = 0 Then Exit Sub


            ' Metadata read once for this table's procedure; a failure here ends the routine at
            ' the next check.
            Dim dtParam As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcDeliveryOrderStatusHistoryAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each rowMaster As DataRow In dtBackup.Rows
                iLoopCtr = iLoopCtr + 1
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcDeliveryOrderStatusHistory [{0}/{1}]...", iLoopCtr.ToString, iLoopCount.ToString))
                ' Repaints progress before the blocking per-row work.
                Application.DoEvents()

                Dim sbSynCommand As New StringBuilder
                With sbSynCommand
                    .AppendLine("Exec pfSyncPOS_AcDeliveryOrderStatusHistoryAddNewUpdateExists ")
                    Dim iParamLoop As Integer = 1
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If iParamLoop = 1 Then
                            .Append(String.Format("{0}", rowParam("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowParam("SmartCommandParam").ToString))
                        End If
                        iParamLoop = iParamLoop + 1
                    Next
                End With

                Dim sbSmartClientSQL As New StringBuilder
                Dim scmd As New SmartCommand(sbSynCommand.ToString)
                With scmd
                    ' Only parameters matching a column of the selected row receive that row's
                    ' value.
                    For Each rowParam As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim sParameterName As String = rowParam("PARAMETER_NAME_ONLY").ToString
                        If rowMaster.Table.Columns.IndexOf(rowParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(sParameterName, rowMaster(sParameterName))
                        End If
                    Next
                    ' Fixed sync fields are set for every row regardless of the selected columns.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sbSmartClientSQL.AppendLine(scmd.GenerateScript(False))

                    Dim erscDataClient As New SmartAccErrMsgList
                    Try
                        Dim sc As New SmartCommand(sbSmartClientSQL.ToString)
                        sc.ExecuteNonQueryCommand(erscDataClient)
                        If erscDataClient.Count > 0 Then erscMaster.Add(erscDataClient.Text)

                        ' The local flag is written only after the server accepted the row.
                        If erscDataClient.Count = 0 Then
                            Using sqlcmd As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcDeliveryOrderStatusHistory SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcDeliveryOrderStatusHistoryID = @AcDeliveryOrderStatusHistoryID "}
                                With sqlcmd
                                    ' The ID is passed as NVarChar text whatever its column type,
                                    ' so any conversion is left to SQL Server's comparison rules.
                                    .Parameters.Add("@AcDeliveryOrderStatusHistoryID", SqlDbType.NVarChar).Value = rowMaster("AcDeliveryOrderStatusHistoryID").ToString
                                    ' Waits for the update to finish before the next row starts.
                                    erscDataClient = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                                    If erscDataClient.Count > 0 Then
                                        erscMaster.Add(erscDataClient.Text)
                                    End If
                                End With
                            End Using
                        End If


                    Catch ex As Exception
                        ' Records the exception in erscMaster and carries on with the next history
                        ' row.
                        erscDataClient.Add(ex.ToString)
                        erscMaster.Add(erscDataClient.Text)
                    End Try
                End With
            Next
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
