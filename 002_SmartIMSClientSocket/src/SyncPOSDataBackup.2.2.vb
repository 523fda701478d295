' Backs up five tables (audit track, the two audit trail tables, and the two cash count tables)
' using one repeated pattern. Each method loads rows through a select procedure and reads the
' parameter list of a matching "AddNewUpdateExists" procedure. For each row it builds a call to
' that procedure, fills it from the row's same-named columns plus fixed sync values, and runs the
' generated script. If that send reports no error, it sets IsBackupSync = 'Y' and BackupSyncDate
' on the source row. All errors are collected in the caller's erscMaster, and the progress bar and
' label are updated through the InvokeIfRequired helpers.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "DO BACKUP SYNC DATA"

    ''' <summary>
    ''' Backs up AcAuditTrack rows one at a time and marks each sent row by RecordID. Errors are
    ''' added to erscMaster and never thrown. If the select or the parameter lookup fails, the
    ''' method stops before any row is sent. A failure on one row is logged and the loop moves on to
    ''' the next row.
    ''' </summary>
    Private Sub DoBackup_AcAuditTrack(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The status label is set before any database work, so it already shows this table even
        ' when the select fails.
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrack..."))

        Dim ersc As New SmartAccErrMsgList
        ' Uses a fresh local list so this query's errors can be copied into erscMaster as one Text
        ' entry.
        Dim cm As New SmartSQLClientCommand("EXEC pfSyncBackupAcAuditTrackSelect ")
        Dim dt As DataTable = cm.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        ' The test is on erscMaster, not on ersc. An error already in the caller's list when this
        ' method is entered also skips this table.
        If erscMaster.Count > 0 Then Exit Sub

        ' The bar is reset and sized to the row count before the empty check. With no rows, the
        ' bar is left at position 0 with maximum 0.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        Dim iCount As Integer = 0
        Dim iCount2 As Integer = dt.Rows.Count
        ' No rows means nothing to send, so the parameter lookup is skipped.
        If iCount2 = 0 Then Exit Sub
        ' Reads the target procedure's parameter metadata once per table and reuses it for every
        ' row. The ORDINAL_POSITION, SmartCommandParam and PARAMETER_NAME_ONLY columns are read
        ' from this table below.
        Dim dtColParams As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcAuditTrackAddNewUpdateExists", erscMaster)
        ' This method's stop for a failed metadata lookup, again tested on erscMaster.
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dt.Rows
            iCount = iCount + 1

            ' Advances the bar by one per row, so after the last row it equals the maximum set
            ' above.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrack [{0}/{1}]...", iCount.ToString, iCount2.ToString))
            ' Lets queued UI messages run between rows, so the window keeps repainting during a
            ' long loop.
            Application.DoEvents()

            ' The call text is rebuilt for every row, even though it depends only on dtColParams.
            Dim sb As New StringBuilder
            With sb
                .AppendLine("Exec pfSyncPOS_AcAuditTrackAddNewUpdateExists ")

                Dim iColCount As Integer = 1
                ' Select with an empty filter returns every parameter row, sorted by
                ' ORDINAL_POSITION, so the placeholders follow the procedure's declared order.
                ' With placeholders A, B and C the text becomes the Exec line, a line break, and
                ' "A,B,C": the first item has no comma and every later one is prefixed with one.
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    If iColCount = 1 Then
                        .Append(String.Format("{0}", drCol.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drCol.Item("SmartCommandParam").ToString))
                    End If
                    iColCount = iColCount + 1
                Next
            End With

            Dim sbScrip As New StringBuilder
            ' The placeholder text built above becomes the command text that the parameter values
            ' below are set on.
            Dim scm As New SmartCommand(sb.ToString)
            With scm
                ' Walks the same ordered parameter list again, this time to supply values.
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    Dim sColName As String = drCol("PARAMETER_NAME_ONLY").ToString
                    ' A value is set only when the selected row has a column with the parameter's
                    ' bare name. Parameters with no matching column get no value from this loop.
                    If dr.Table.Columns.IndexOf(drCol.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(sColName, dr.Item(sColName))
                    End If
                Next

                ' These sync values are set after the row columns. Today carries only the date,
                ' while Now carries the full time, and both are read fresh for every row.
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                ' Identifies the sending client socket, location and terminal from this object's
                ' own fields.
                .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)

                .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)

                ' The forwarded copy carries the backed-up flag and time as well, matching what is
                ' written to the source row after a successful send.
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                ' The generated script for this one row is the only text in sbScrip, which then
                ' becomes the command that is run.
                sbScrip.AppendLine(scm.GenerateScript(False))
            End With

            ' Holds errors for this row only. That list is what decides below whether the row gets
            ' marked.
            Dim erscUpdateBackupData As New SmartAccErrMsgList
            Try
                ' Runs the generated script as one command through SmartCommand. This is a
                ' separate command type from the SmartSQLClient calls used for the select and the
                ' mark-back.
                Dim cmBackup As New SmartCommand(sbScrip.ToString)
                ' Errors go into this row's list first and are then copied into erscMaster.
                cmBackup.ExecuteNonQueryCommand(erscUpdateBackupData)
                If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)

                ' The row is marked only if its own send added no error, so one earlier error does
                ' not stop later rows from being marked as backed up.
                If erscUpdateBackupData.Count = 0 Then
                    ' The marker update is plain parameterised SQL against the source table, keyed
                    ' on RecordID.
                    Using cmUpdate As New SqlClient.SqlCommand

                        cmUpdate.CommandType = CommandType.Text
                        cmUpdate.CommandText = "UPDATE AcAuditTrack SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID "
                        ' Convert.ToInt64 throws on a DBNull RecordID. That exception lands in the
                        ' Catch below, so the row stays unmarked.
                        cmUpdate.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(dr.Item("RecordID"))
                        ' Blocks on .Result until the async update finishes. The returned list
                        ' replaces the row's list, so only the update's own errors are forwarded
                        ' here.
                        erscUpdateBackupData = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmUpdate).Result
                        If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)
                    End Using
                End If
            Catch ex As Exception
                ' Any exception from sending or marking is stored as text, not rethrown, so the
                ' For Each continues with the next row.
                erscUpdateBackupData.Add(ex.ToString)
                erscMaster.Add(erscUpdateBackupData.Text)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same flow as DoBackup_AcAuditTrack, but for AcAuditTrailD: it reads from
    ''' pfSyncBackupAcAuditTrailDSelect, sends through pfSyncPOS_AcAuditTrailDAddNewUpdateExists,
    ''' and marks source rows by RecordID.
    ''' </summary>
    Private Sub DoBackup_AcAuditTrailD(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrailD..."))

        Dim ersc As New SmartAccErrMsgList
        ' A failed select here leaves dt unusable, which is why the erscMaster check below must
        ' come before dt.Rows is read.
        Dim cm As New SmartSQLClientCommand("EXEC pfSyncBackupAcAuditTrailDSelect ")
        Dim dt As DataTable = cm.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        If erscMaster.Count > 0 Then Exit Sub

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        Dim iCount As Integer = 0
        Dim iCount2 As Integer = dt.Rows.Count
        ' An empty result exits before the parameter lookup, so no metadata call is made for an
        ' empty table.
        If iCount2 = 0 Then Exit Sub
        ' The parameter metadata for this procedure is fetched once and shared by every row in the
        ' loop.
        Dim dtColParams As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcAuditTrailDAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dt.Rows
            iCount = iCount + 1

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrailD [{0}/{1}]...", iCount.ToString, iCount2.ToString))
            ' Keeps the UI responsive between rows, because the sends below block this thread.
            Application.DoEvents()

            Dim sb As New StringBuilder
            With sb
                .AppendLine("Exec pfSyncPOS_AcAuditTrailDAddNewUpdateExists ")

                Dim iColCount As Integer = 1
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    If iColCount = 1 Then
                        .Append(String.Format("{0}", drCol.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drCol.Item("SmartCommandParam").ToString))
                    End If
                    iColCount = iColCount + 1
                Next
            End With

            Dim sbScrip As New StringBuilder
            Dim scm As New SmartCommand(sb.ToString)
            With scm
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    Dim sColName As String = drCol("PARAMETER_NAME_ONLY").ToString
                    ' The match is by name against the selected table's columns. A renamed column
                    ' or parameter silently drops that value instead of raising an error.
                    If dr.Table.Columns.IndexOf(drCol.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(sColName, dr.Item(sColName))
                    End If
                Next

                ' The same sync values are sent for every table, so each target procedure is
                ' expected to take these names.
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)

                .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                ' GenerateScript is called with False, and its returned text is what gets
                ' executed.
                sbScrip.AppendLine(scm.GenerateScript(False))
            End With

            Dim erscUpdateBackupData As New SmartAccErrMsgList
            Try
                Dim cmBackup As New SmartCommand(sbScrip.ToString)
                ' The send's errors go to this row's list, and that list decides whether the row
                ' is marked.
                cmBackup.ExecuteNonQueryCommand(erscUpdateBackupData)
                If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)

                ' Marked only if this row's own send added no error.
                If erscUpdateBackupData.Count = 0 Then
                    Using cmUpdate As New SqlClient.SqlCommand

                        cmUpdate.CommandType = CommandType.Text
                        cmUpdate.CommandText = "UPDATE AcAuditTrailD SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID "
                        ' RecordID is the key for the audit trail detail rows, sent as BigInt.
                        cmUpdate.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(dr.Item("RecordID"))
                        ' Waits for the update to finish before the next row starts, so rows are
                        ' marked strictly in loop order.
                        erscUpdateBackupData = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmUpdate).Result
                        If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)
                    End Using
                End If
            Catch ex As Exception
                ' The row's list may already contain send errors before the exception text is
                ' appended. Its whole Text is then copied to erscMaster.
                erscUpdateBackupData.Add(ex.ToString)
                erscMaster.Add(erscUpdateBackupData.Text)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' AcAuditTrailM version of the same backup: it reads from pfSyncBackupAcAuditTrailMSelect,
    ''' sends through pfSyncPOS_AcAuditTrailMAddNewUpdateExists, and marks rows by RecordID.
    ''' </summary>
    Private Sub DoBackup_AcAuditTrailM(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrailM..."))

        Dim ersc As New SmartAccErrMsgList
        Dim cm As New SmartSQLClientCommand("EXEC pfSyncBackupAcAuditTrailMSelect ")
        Dim dt As DataTable = cm.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        ' Stops here if the select failed or erscMaster already held errors, leaving the progress
        ' bar as the previous step left it.
        If erscMaster.Count > 0 Then Exit Sub

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum is the number of rows returned, for example 250 rows gives a bar running
        ' from 0 to 250.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        Dim iCount As Integer = 0
        Dim iCount2 As Integer = dt.Rows.Count
        If iCount2 = 0 Then Exit Sub
        Dim dtColParams As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcAuditTrailMAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dt.Rows
            iCount = iCount + 1

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' The label shows the 1-based row number over the total, such as "[3/250]".
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcAuditTrailM [{0}/{1}]...", iCount.ToString, iCount2.ToString))
            Application.DoEvents()

            Dim sb As New StringBuilder
            With sb
                .AppendLine("Exec pfSyncPOS_AcAuditTrailMAddNewUpdateExists ")

                Dim iColCount As Integer = 1
                ' The leading Exec line ends with a line break, so the placeholder list starts on
                ' the next line of the command text.
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    If iColCount = 1 Then
                        .Append(String.Format("{0}", drCol.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drCol.Item("SmartCommandParam").ToString))
                    End If
                    iColCount = iColCount + 1
                Next
            End With

            Dim sbScrip As New StringBuilder
            Dim scm As New SmartCommand(sb.ToString)
            With scm
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    Dim sColName As String = drCol("PARAMETER_NAME_ONLY").ToString
                    ' Only columns present in this select's result can supply values. Other
                    ' parameters keep whatever value SmartCommand holds for them.
                    If dr.Table.Columns.IndexOf(drCol.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(sColName, dr.Item(sColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)

                .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)

                ' IsBackupSync is sent as the string "Y", the same value the UPDATE below writes
                ' on the source row.
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                sbScrip.AppendLine(scm.GenerateScript(False))
            End With

            Dim erscUpdateBackupData As New SmartAccErrMsgList
            Try
                Dim cmBackup As New SmartCommand(sbScrip.ToString)
                cmBackup.ExecuteNonQueryCommand(erscUpdateBackupData)
                ' Any send error is recorded in erscMaster, but the loop continues. erscMaster
                ' only gates the early exits before the loop.
                If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)

                ' Marked only if this row's own send added no error.
                If erscUpdateBackupData.Count = 0 Then
                    Using cmUpdate As New SqlClient.SqlCommand

                        cmUpdate.CommandType = CommandType.Text
                        ' AcAuditTrailM rows are also marked by RecordID, with BackupSyncDate
                        ' taken from the server's GETDATE().
                        cmUpdate.CommandText = "UPDATE AcAuditTrailM SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID "
                        cmUpdate.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(dr.Item("RecordID"))
                        erscUpdateBackupData = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmUpdate).Result
                        If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)
                    End Using
                End If
            Catch ex As Exception
                ' This catch also covers a missing RecordID column in dr, since dr.Item throws in
                ' that case.
                erscUpdateBackupData.Add(ex.ToString)
                erscMaster.Add(erscUpdateBackupData.Text)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' AcCshCnt version of the backup. Unlike the audit tables, rows are marked by DocumentNo
    ''' instead of RecordID.
    ''' </summary>
    Private Sub DoBackup_AcCshCnt(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCshCnt..."))

        Dim ersc As New SmartAccErrMsgList
        Dim cm As New SmartSQLClientCommand("EXEC pfSyncBackupAcCshCntSelect ")
        Dim dt As DataTable = cm.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        ' The same early exit: any error in erscMaster stops this table before the progress bar is
        ' touched.
        If erscMaster.Count > 0 Then Exit Sub

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        Dim iCount As Integer = 0
        Dim iCount2 As Integer = dt.Rows.Count
        ' Zero rows ends the method with the bar at 0 and no call to the target procedure.
        If iCount2 = 0 Then Exit Sub
        Dim dtColParams As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcCshCntAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dt.Rows
            iCount = iCount + 1

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCshCnt [{0}/{1}]...", iCount.ToString, iCount2.ToString))
            Application.DoEvents()

            Dim sb As New StringBuilder
            With sb
                .AppendLine("Exec pfSyncPOS_AcCshCntAddNewUpdateExists ")

                Dim iColCount As Integer = 1
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    If iColCount = 1 Then
                        .Append(String.Format("{0}", drCol.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drCol.Item("SmartCommandParam").ToString))
                    End If
                    iColCount = iColCount + 1
                Next
            End With

            Dim sbScrip As New StringBuilder
            Dim scm As New SmartCommand(sb.ToString)
            With scm
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    Dim sColName As String = drCol("PARAMETER_NAME_ONLY").ToString
                    If dr.Table.Columns.IndexOf(drCol.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(sColName, dr.Item(sColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)

                .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                ' BackupSyncDate here comes from the client clock through Now, while the source
                ' table's BackupSyncDate comes from the server's GETDATE(), so the two can differ.
                .SetParameter("BackupSyncDate", Now)

                sbScrip.AppendLine(scm.GenerateScript(False))
            End With

            Dim erscUpdateBackupData As New SmartAccErrMsgList
            Try
                Dim cmBackup As New SmartCommand(sbScrip.ToString)
                cmBackup.ExecuteNonQueryCommand(erscUpdateBackupData)
                If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)

                ' Marked only if this row's own send added no error.
                If erscUpdateBackupData.Count = 0 Then
                    Using cmUpdate As New SqlClient.SqlCommand

                        cmUpdate.CommandType = CommandType.Text
                        ' Marks every AcCshCnt row that shares this DocumentNo.
                        cmUpdate.CommandText = "UPDATE AcCshCnt SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "
                        ' The value is passed as text via ToString, so a DBNull DocumentNo becomes
                        ' an empty string instead of throwing.
                        cmUpdate.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr.Item("DocumentNo").ToString
                        erscUpdateBackupData = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmUpdate).Result
                        ' A failed mark is reported, but the target copy was already written, so
                        ' that row may be sent again on a later backup.
                        If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)
                    End Using
                End If
            Catch ex As Exception
                ' Exception text goes to the same master list as the other errors, with no note of
                ' which DocumentNo failed.
                erscUpdateBackupData.Add(ex.ToString)
                erscMaster.Add(erscUpdateBackupData.Text)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' AcCshCntD version of the backup. Each detail row is identified by DocumentNo together with
    ''' ItemNo.
    ''' </summary>
    Private Sub DoBackup_AcCshCntD(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCshCntD..."))

        Dim ersc As New SmartAccErrMsgList
        Dim cm As New SmartSQLClientCommand("EXEC pfSyncBackupAcCshCntDSelect ")
        Dim dt As DataTable = cm.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        ' Same gate as in the other methods: errors from the select, or errors already passed in,
        ' end the method here.
        If erscMaster.Count > 0 Then Exit Sub

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        Dim iCount As Integer = 0
        Dim iCount2 As Integer = dt.Rows.Count
        ' An empty detail table skips both the parameter lookup and the loop.
        If iCount2 = 0 Then Exit Sub
        Dim dtColParams As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcCshCntDAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub
        For Each dr As DataRow In dt.Rows
            iCount = iCount + 1

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCshCntD [{0}/{1}]...", iCount.ToString, iCount2.ToString))
            Application.DoEvents()

            Dim sb As New StringBuilder
            With sb
                .AppendLine("Exec pfSyncPOS_AcCshCntDAddNewUpdateExists ")

                Dim iColCount As Integer = 1
                ' The placeholder order comes only from ORDINAL_POSITION, never from the column
                ' order of dt.
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    If iColCount = 1 Then
                        .Append(String.Format("{0}", drCol.Item("SmartCommandParam").ToString))
                    Else
                        .Append(String.Format(",{0}", drCol.Item("SmartCommandParam").ToString))
                    End If
                    iColCount = iColCount + 1
                Next
            End With

            Dim sbScrip As New StringBuilder
            Dim scm As New SmartCommand(sb.ToString)
            With scm
                For Each drCol As DataRow In dtColParams.Select("", "ORDINAL_POSITION")
                    Dim sColName As String = drCol("PARAMETER_NAME_ONLY").ToString
                    ' Columns in dt with no matching parameter are ignored. Only parameter names
                    ' drive which values are read from the row.
                    If dr.Table.Columns.IndexOf(drCol.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(sColName, dr.Item(sColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)

                .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                sbScrip.AppendLine(scm.GenerateScript(False))
            End With

            Dim erscUpdateBackupData As New SmartAccErrMsgList
            Try
                Dim cmBackup As New SmartCommand(sbScrip.ToString)
                cmBackup.ExecuteNonQueryCommand(erscUpdateBackupData)
                If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)

                ' Marked only if this row's own send added no error.
                If erscUpdateBackupData.Count = 0 Then
                    Using cmUpdate As New SqlClient.SqlCommand

                        cmUpdate.CommandType = CommandType.Text
                        ' The composite key restricts the update to one line of one document,
                        ' where AcCshCnt above matches on DocumentNo alone.
                        cmUpdate.CommandText = "UPDATE AcCshCntD SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND ItemNo = @ItemNo "
                        cmUpdate.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr.Item("DocumentNo").ToString
                        ' Convert.ToInt32 throws for DBNull or out-of-range ItemNo values, and
                        ' that exception is handled by the Catch below.
                        cmUpdate.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("ItemNo"))
                        erscUpdateBackupData = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmUpdate).Result
                        If erscUpdateBackupData.Count > 0 Then erscMaster.Add(erscUpdateBackupData.Text)
                    End Using
                End If
            Catch ex As Exception
                ' As in the other methods, the error is recorded and the loop continues. Only this
                ' failed row stays unmarked.
                erscUpdateBackupData.Add(ex.ToString)
                erscMaster.Add(erscUpdateBackupData.Text)
            End Try
        Next
    End Sub

#End Region

End Class
