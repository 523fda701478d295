' Five methods back up five local tables row by row. Each runs a pfSyncBackup...Select procedure
' to get pending rows and sends every row through the matching pfSyncPOS_...AddNewUpdateExists
' procedure. When a send reports no error, it marks the local row with IsBackupSync = 'Y' and
' BackupSyncDate. All five share the caller's ByRef error list erscMaster and only ever add to it;
' if the list already holds errors after the select, the method sends nothing. Within the row loop
' a failed row is recorded and the next row still runs. Progress reaches the bar and label through
' the InvokeIfRequired helpers and Application.DoEvents.
Imports SmartAccLibrary
Imports System.Data.SqlClient
Imports System.Data
Imports Newtonsoft.Json
Imports System.Text

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Backs up AcRazerRMSExceptionalTrxRecords, whose rows are keyed by RecordID. The select runs
    ''' even when erscMaster already holds errors, but no row is sent or marked unless the list is
    ''' still empty after the select's own errors are copied in.
    ''' </summary>
    Private Sub DoBackup_AcRazerRMSExceptionalTrxRecords(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        '//TableName: AcRazerRMSExceptionalTrxRecords
        '//Column: RecordID
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSExceptionalTrxRecords..."))
        ' The select gets its own error list so its result can be tested alone and then copied
        ' into erscMaster as one Text entry.
        Dim erscInfo As New SmartAccErrMsgList
        Dim strSQLStatement As String = "EXEC pfSyncBackupAcRazerRMSExceptionalTrxRecordsSelect "
        '[AcRazerRMSExceptionalTrxRecords]
        Dim dtbMaster As DataTable = (New SmartSQLClientCommand(strSQLStatement)).ExecuteDataTable(erscInfo)
        ' The copy happens before the next test. That test then fails on this select's errors and
        ' also on any errors left in the shared list by earlier work.
        If erscInfo.Count > 0 Then erscMaster.Add(erscInfo.Text)
        If erscMaster.Count = 0 Then
            ' The bar is reset and sized before the loop because each row advances Position by one
            ' from zero. With 3 pending rows the maximum is 3 and the bar ends at 3.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbMaster.Rows.Count)
            Dim IntFRunNo As Integer = 0
            Dim IntFRunCount As Integer = dtbMaster.Rows.Count

            ' With no pending rows nothing is sent and the parameter lookup is skipped.
            If IntFRunCount = 0 Then

            Else
                ' The target procedure's parameter metadata is read once for all rows. Each row of
                ' dtb supplies ORDINAL_POSITION, SmartCommandParam and PARAMETER_NAME_ONLY, used
                ' below. Errors go straight into erscMaster, which was empty at the test above, so
                ' any error this lookup adds ends the method before a row is sent.
                Dim dtb As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcRazerRMSExceptionalTrxRecordsAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each rowMaster As DataRow In dtbMaster.Rows
                    IntFRunNo = IntFRunNo + 1
                    ' This reads the current Position and adds one, which relies on the reset to 0
                    ' before the loop.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' With IntFRunCount = 3 the label shows [1/3], then [2/3], then [3/3].
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSExceptionalTrxRecords [{0}/{1}]...", IntFRunNo.ToString, IntFRunCount.ToString))
                    ' This processes pending window messages so the label and bar can repaint
                    ' while this loop holds the thread.
                    Application.DoEvents()

                    ' The call text is rebuilt for every row even though it depends only on dtb,
                    ' so it comes out the same each time.
                    Dim sbSql As New StringBuilder
                    sbSql.AppendLine("Exec pfSyncPOS_AcRazerRMSExceptionalTrxRecordsAddNewUpdateExists ")

                    ' IntX marks the first parameter so only later ones get a leading comma.
                    ' SmartCommandParam values p1, p2, p3 in that order give the procedure name
                    ' line followed by p1,p2,p3.
                    Dim IntX As Integer = 1
                    ' DataTable.Select with an empty filter returns every row, here sorted
                    ' ascending by ORDINAL_POSITION, so the argument list follows the procedure's
                    ' declared parameter order.
                    For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                        If IntX = 1 Then
                            sbSql.Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            sbSql.Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If

                        IntX = IntX + 1
                    Next
                    Dim sbInsert As New StringBuilder
                    Dim scmd As New SmartCommand(sbSql.ToString())
                    With scmd
                        ' Values are matched to parameters by name, not by position. A parameter
                        ' whose PARAMETER_NAME_ONLY has no column of that name in the selected row
                        ' is given no value here.
                        For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String = row("PARAMETER_NAME_ONLY").ToString()
                            ' Columns.IndexOf returns -1 when no column has that name.
                            If rowMaster.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) < 0 Then
                                'Not Record in AcRazerRMSExceptionalTrxRecords ;
                            Else
                                .SetParameter(strParamName, rowMaster(strParamName))
                            End If
                        Next

                        ' These seven values do not come from the row. They stamp the copy with
                        ' the send date and time, this client's socket, location and terminal IDs,
                        ' and the backup flag and date. They are set after the row's columns.
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)
                        ' GenerateScript(False) turns the command and its parameter values into
                        ' script text, which runs as a new SmartCommand below. sbInsert is created
                        ' fresh for each row, so it holds only this row's script.
                        sbInsert.AppendLine(scmd.GenerateScript(False))

                        ' This list is fresh for each row, so the test after the send reflects
                        ' this row alone.
                        Dim erscInfo2 As New SmartAccErrMsgList
                        Try
                            Dim scommon As New SmartCommand(sbInsert.ToString())
                            ' Errors from this call go into erscInfo2 and are copied into
                            ' erscMaster.
                            scommon.ExecuteNonQueryCommand(erscInfo2)
                            If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                            ' This check reads this row's list only, so an error from an earlier
                            ' row does not stop this row from being marked.
                            If erscInfo2.Count = 0 Then

                                '//Update Record to IsBackupSync = 'Y'
                                Using SQLComm As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcRazerRMSExceptionalTrxRecords SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                                    ' RecordID is the key used to mark the local row.
                                    ' Convert.ToInt64 throws on DBNull; the send has already run
                                    ' by then, so the Catch records the error and the row stays
                                    ' unmarked though it was sent.
                                    SQLComm.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(rowMaster("RecordID"))
                                    ' .Result blocks until the update finishes, and a fault in the
                                    ' task surfaces as an exception caught below. erscInfo2 is
                                    ' replaced by the returned list, whose errors the next line
                                    ' copies.
                                    erscInfo2 = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLComm).Result
                                    If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                                End Using
                            End If
                        Catch ex As Exception
                            ' An exception while building, sending or marking this row is
                            ' recorded, and the loop goes on to the next row instead of ending the
                            ' backup.
                            erscInfo2.Add(ex.ToString())
                            erscMaster.Add(erscInfo2.Text)
                        End Try
                    End With
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the same steps as the exceptional records backup for AcRazerRMSUploadTNGTrxRecords,
    ''' with its own select and AddNewUpdateExists procedures. Rows are marked by a BigInt RecordID
    ''' only after a send with no errors.
    ''' </summary>
    Private Sub DoBackup_AcRazerRMSUploadTNGTrxRecords(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        '//TableName: AcRazerRMSUploadTNGTrxRecords
        '//Column: RecordID
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSUploadTNGTrxRecords..."))
        Dim erscInfo As New SmartAccErrMsgList
        Dim strSQLStatement As String = "EXEC pfSyncBackupAcRazerRMSUploadTNGTrxRecordsSelect "
        '[AcRazerRMSUploadTNGTrxRecords]
        Dim dtbMaster As DataTable = (New SmartSQLClientCommand(strSQLStatement)).ExecuteDataTable(erscInfo)
        ' Select errors join the shared list, and the test below also stops on errors from earlier
        ' backups.
        If erscInfo.Count > 0 Then erscMaster.Add(erscInfo.Text)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbMaster.Rows.Count)
            Dim IntFRunNo As Integer = 0
            Dim IntFRunCount As Integer = dtbMaster.Rows.Count

            If IntFRunCount = 0 Then

            Else
                ' The parameter metadata is fetched once, before the row loop, and an error here
                ' ends the method with nothing sent.
                Dim dtb As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcRazerRMSUploadTNGTrxRecordsAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each rowMaster As DataRow In dtbMaster.Rows
                    IntFRunNo = IntFRunNo + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSUploadTNGTrxRecords [{0}/{1}]...", IntFRunNo.ToString, IntFRunCount.ToString))
                    ' Keeps the window responsive between rows, since each row costs two database
                    ' calls.
                    Application.DoEvents()

                    Dim sbSql As New StringBuilder
                    sbSql.AppendLine("Exec pfSyncPOS_AcRazerRMSUploadTNGTrxRecordsAddNewUpdateExists ")

                    Dim IntX As Integer = 1
                    For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                        If IntX = 1 Then
                            sbSql.Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            sbSql.Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If

                        IntX = IntX + 1
                    Next
                    Dim sbInsert As New StringBuilder
                    Dim scmd As New SmartCommand(sbSql.ToString())
                    With scmd
                        ' Only parameters with a same-named column in the row get a value; others
                        ' are left unset.
                        For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String = row("PARAMETER_NAME_ONLY").ToString()
                            If rowMaster.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) < 0 Then
                                'Not Record in AcRazerRMSUploadTNGTrxRecords ;
                            Else
                                .SetParameter(strParamName, rowMaster(strParamName))
                            End If
                        Next

                        ' The sync stamp values are set after the row's own columns for every row.
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)
                        sbInsert.AppendLine(scmd.GenerateScript(False))

                        Dim erscInfo2 As New SmartAccErrMsgList
                        Try
                            Dim scommon As New SmartCommand(sbInsert.ToString())
                            scommon.ExecuteNonQueryCommand(erscInfo2)
                            If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                            ' As in the exceptional records backup, this passes only while this
                            ' row's send recorded no error.
                            If erscInfo2.Count = 0 Then

                                '//Update Record to IsBackupSync = 'Y'
                                Using SQLComm As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcRazerRMSUploadTNGTrxRecords SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                                    ' Convert.ToInt64 throws on a DBNull RecordID. That happens
                                    ' after the send, so the row is sent but not marked.
                                    SQLComm.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(rowMaster("RecordID"))
                                    ' This waits on the task; the returned list replaces erscInfo2
                                    ' and is copied on the next line.
                                    erscInfo2 = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLComm).Result
                                    If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                                End Using
                            End If
                        Catch ex As Exception
                            ' The exception text joins this row's list, which is copied into
                            ' erscMaster; the next row still runs.
                            erscInfo2.Add(ex.ToString())
                            erscMaster.Add(erscInfo2.Text)
                        End Try
                    End With
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysDocNo with the same steps as the record tables above. The table has no RecordID,
    ''' so a sent row is marked by its three-column key Terminal, DocumentGroup and DocumentType.
    ''' </summary>
    Private Sub DoBackup_SysDocNo(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        '//TableName: SysDocNo
        '//Column: Terminal, DocumentGroup, DocumentType
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysDocNo..."))
        Dim erscInfo As New SmartAccErrMsgList
        Dim strSQLStatement As String = "EXEC pfSyncBackupSysDocNoSelect "
        '[SysDocNo]
        Dim dtbMaster As DataTable = (New SmartSQLClientCommand(strSQLStatement)).ExecuteDataTable(erscInfo)
        ' The select result is read only if the shared list still has no errors after this copy.
        If erscInfo.Count > 0 Then erscMaster.Add(erscInfo.Text)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbMaster.Rows.Count)
            Dim IntFRunNo As Integer = 0
            Dim IntFRunCount As Integer = dtbMaster.Rows.Count

            If IntFRunCount = 0 Then

            Else
                ' The parameter list for pfSyncPOS_SysDocNoAddNewUpdateExists is read once and
                ' reused for every SysDocNo row.
                Dim dtb As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_SysDocNoAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each rowMaster As DataRow In dtbMaster.Rows
                    IntFRunNo = IntFRunNo + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysDocNo [{0}/{1}]...", IntFRunNo.ToString, IntFRunCount.ToString))
                    ' Processes window messages so the [n/total] label is seen as each row starts.
                    Application.DoEvents()

                    Dim sbSql As New StringBuilder
                    sbSql.AppendLine("Exec pfSyncPOS_SysDocNoAddNewUpdateExists ")

                    Dim IntX As Integer = 1
                    For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                        If IntX = 1 Then
                            sbSql.Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            sbSql.Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If

                        IntX = IntX + 1
                    Next
                    Dim sbInsert As New StringBuilder
                    Dim scmd As New SmartCommand(sbSql.ToString())
                    With scmd
                        For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String = row("PARAMETER_NAME_ONLY").ToString()
                            ' A parameter is filled only when SysDocNo's selected columns include
                            ' its PARAMETER_NAME_ONLY.
                            If rowMaster.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) < 0 Then
                                'Not Record in SysDocNo ;
                            Else
                                .SetParameter(strParamName, rowMaster(strParamName))
                            End If
                        Next

                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)
                        ' The generated script for this row is run on its own below, one send per
                        ' row.
                        sbInsert.AppendLine(scmd.GenerateScript(False))

                        Dim erscInfo2 As New SmartAccErrMsgList
                        Try
                            Dim scommon As New SmartCommand(sbInsert.ToString())
                            scommon.ExecuteNonQueryCommand(erscInfo2)
                            If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                            ' This passes only while this row's send recorded no error.
                            If erscInfo2.Count = 0 Then

                                '//Update Record to IsBackupSync = 'Y'
                                Using SQLComm As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE SysDocNo SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE Terminal = @Terminal AND DocumentGroup = @DocumentGroup AND DocumentType = @DocumentType"}
                                    ' All three key parts are passed as NVarChar text taken with
                                    ' ToString, and the WHERE clause needs all three to match.
                                    SQLComm.Parameters.Add("@Terminal", SqlDbType.NVarChar).Value = rowMaster("Terminal").ToString()
                                    SQLComm.Parameters.Add("@DocumentGroup", SqlDbType.NVarChar).Value = rowMaster("DocumentGroup").ToString()
                                    SQLComm.Parameters.Add("@DocumentType", SqlDbType.NVarChar).Value = rowMaster("DocumentType").ToString()
                                    ' Blocks on the async update; a returned error is copied, and
                                    ' an exception goes to the Catch.
                                    erscInfo2 = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLComm).Result
                                    If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                                End Using
                            End If
                        Catch ex As Exception
                            ' Any failure for this key is recorded without stopping the loop.
                            erscInfo2.Add(ex.ToString())
                            erscMaster.Add(erscInfo2.Text)
                        End Try
                    End With
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysLogAPITrxRow with the same steps as the exceptional records backup, marking each
    ''' sent row by its BigInt RecordID.
    ''' </summary>
    Private Sub DoBackup_SysLogAPITrxRow(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        '//TableName: SysLogAPITrxRow
        '//Column: RecordID
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogAPITrxRow..."))
        Dim erscInfo As New SmartAccErrMsgList
        Dim strSQLStatement As String = "EXEC pfSyncBackupSysLogAPITrxRowSelect "
        '[SysLogAPITrxRow]
        Dim dtbMaster As DataTable = (New SmartSQLClientCommand(strSQLStatement)).ExecuteDataTable(erscInfo)
        ' The select's errors are copied so that the next test covers them and any errors already
        ' in the list.
        If erscInfo.Count > 0 Then erscMaster.Add(erscInfo.Text)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbMaster.Rows.Count)
            Dim IntFRunNo As Integer = 0
            Dim IntFRunCount As Integer = dtbMaster.Rows.Count

            If IntFRunCount = 0 Then

            Else
                ' An error fetching this procedure's parameters ends the method before any row is
                ' sent.
                Dim dtb As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_SysLogAPITrxRowAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each rowMaster As DataRow In dtbMaster.Rows
                    IntFRunNo = IntFRunNo + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogAPITrxRow [{0}/{1}]...", IntFRunNo.ToString, IntFRunCount.ToString))
                    ' Lets the bar and label repaint between rows while this loop holds the
                    ' thread.
                    Application.DoEvents()

                    Dim sbSql As New StringBuilder
                    sbSql.AppendLine("Exec pfSyncPOS_SysLogAPITrxRowAddNewUpdateExists ")

                    Dim IntX As Integer = 1
                    For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                        If IntX = 1 Then
                            sbSql.Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            sbSql.Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If

                        IntX = IntX + 1
                    Next
                    Dim sbInsert As New StringBuilder
                    Dim scmd As New SmartCommand(sbSql.ToString())
                    With scmd
                        For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String = row("PARAMETER_NAME_ONLY").ToString()
                            ' A row missing a column for this parameter leaves that parameter
                            ' without a value from the row.
                            If rowMaster.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) < 0 Then
                                'Not Record in SysLogAPITrxRow ;
                            Else
                                .SetParameter(strParamName, rowMaster(strParamName))
                            End If
                        Next

                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)
                        ' The row's script is appended to a fresh builder, so each send carries
                        ' one row.
                        sbInsert.AppendLine(scmd.GenerateScript(False))

                        Dim erscInfo2 As New SmartAccErrMsgList
                        Try
                            Dim scommon As New SmartCommand(sbInsert.ToString())
                            scommon.ExecuteNonQueryCommand(erscInfo2)
                            If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                            ' This row is marked only when its own send produced no error,
                            ' whatever earlier rows reported.
                            If erscInfo2.Count = 0 Then

                                '//Update Record to IsBackupSync = 'Y'
                                Using SQLComm As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE SysLogAPITrxRow SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                                    ' The RecordID conversion runs after the send, so an exception
                                    ' here leaves a sent row unmarked.
                                    SQLComm.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(rowMaster("RecordID"))
                                    erscInfo2 = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLComm).Result
                                    If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                                End Using
                            End If
                        Catch ex As Exception
                            ' Failures for one SysLogAPITrxRow row are recorded, and the loop
                            ' moves on.
                            erscInfo2.Add(ex.ToString())
                            erscMaster.Add(erscInfo2.Text)
                        End Try
                    End With
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysLogCreditCardTerminal with the same steps as the exceptional records backup,
    ''' marking each sent row by its BigInt RecordID.
    ''' </summary>
    Private Sub DoBackup_SysLogCreditCardTerminal(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        '//TableName: SysLogCreditCardTerminal
        '//Column: RecordID
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogCreditCardTerminal..."))
        Dim erscInfo As New SmartAccErrMsgList
        Dim strSQLStatement As String = "EXEC pfSyncBackupSysLogCreditCardTerminalSelect "
        '[SysLogCreditCardTerminal]
        Dim dtbMaster As DataTable = (New SmartSQLClientCommand(strSQLStatement)).ExecuteDataTable(erscInfo)
        If erscInfo.Count > 0 Then erscMaster.Add(erscInfo.Text)
        ' Nothing is sent if the shared list holds any error after the select, including errors
        ' from earlier backups.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbMaster.Rows.Count)
            Dim IntFRunNo As Integer = 0
            Dim IntFRunCount As Integer = dtbMaster.Rows.Count

            If IntFRunCount = 0 Then

            Else
                ' The parameter metadata is read once before the loop, and an error here ends the
                ' method.
                Dim dtb As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_SysLogCreditCardTerminalAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each rowMaster As DataRow In dtbMaster.Rows
                    IntFRunNo = IntFRunNo + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogCreditCardTerminal [{0}/{1}]...", IntFRunNo.ToString, IntFRunCount.ToString))
                    Application.DoEvents()

                    Dim sbSql As New StringBuilder
                    sbSql.AppendLine("Exec pfSyncPOS_SysLogCreditCardTerminalAddNewUpdateExists ")

                    Dim IntX As Integer = 1
                    For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                        If IntX = 1 Then
                            sbSql.Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            sbSql.Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If

                        IntX = IntX + 1
                    Next
                    Dim sbInsert As New StringBuilder
                    Dim scmd As New SmartCommand(sbSql.ToString())
                    With scmd
                        For Each row As DataRow In dtb.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String = row("PARAMETER_NAME_ONLY").ToString()
                            ' As in the other backups, a parameter gets a value only when the row
                            ' has a column of the same name.
                            If rowMaster.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) < 0 Then
                                'Not Record in SysLogCreditCardTerminal ;
                            Else
                                .SetParameter(strParamName, rowMaster(strParamName))
                            End If
                        Next

                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        ' This stamp is the last of the seven fixed values set after the row's
                        ' columns, before the script is generated.
                        .SetParameter("BackupSyncDate", DateTime.Now)
                        sbInsert.AppendLine(scmd.GenerateScript(False))

                        Dim erscInfo2 As New SmartAccErrMsgList
                        Try
                            Dim scommon As New SmartCommand(sbInsert.ToString())
                            scommon.ExecuteNonQueryCommand(erscInfo2)
                            If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                            ' The local row is marked only if this row's send reported no error.
                            If erscInfo2.Count = 0 Then

                                '//Update Record to IsBackupSync = 'Y'
                                Using SQLComm As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE SysLogCreditCardTerminal SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                                    SQLComm.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(rowMaster("RecordID"))
                                    ' Waits for the update to finish; its error list replaces
                                    ' erscInfo2 and is copied on the next line.
                                    erscInfo2 = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLComm).Result
                                    If erscInfo2.Count > 0 Then erscMaster.Add(erscInfo2.Text)
                                End Using
                            End If
                        Catch ex As Exception
                            ' The exception is recorded in the shared list, and the next
                            ' SysLogCreditCardTerminal row is still processed.
                            erscInfo2.Add(ex.ToString())
                            erscMaster.Add(erscInfo2.Text)
                        End Try
                    End With
                Next
            End If
        End If
    End Sub

End Class
