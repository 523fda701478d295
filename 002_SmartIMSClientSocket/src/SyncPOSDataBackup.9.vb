' Backs up the local SysTerminalSetting and SysSetting rows returned by two selection procedures
' to the server, one call per row, then marks each row as backed up locally. Both DoBackup methods
' follow the same path: select the rows, fetch the server procedure's parameter list once through
' GetServerStoredProcParameters, build an Exec script whose arguments follow that list's order,
' bind the matching row columns plus fixed sync fields, execute, then set IsBackupSync and
' BackupSyncDate on the local row. Errors collect in the caller's list; a failure before the row
' loop stops the method, while a failure on one row is only recorded and the loop moves on.
Imports DevExpress.XtraEditors
Imports System.Text

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Runs only while erscMaster is empty, so errors left in the same list by an earlier backup
    ''' step skip this table entirely.
    ''' </summary>
    Private Sub DoBackup_SysTerminalSetting(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysTerminalSetting...")

        Dim eRsc As New SmartAccErrMsgList
        Dim sqlCommand As New SmartSQLClientCommand("EXEC pfSyncBackupSysTerminalSettingSelect ")
        Dim dt As DataTable
        dt = sqlCommand.ExecuteDataTable(eRsc)
        If eRsc.Count > 0 Then erscMaster.Add(eRsc.Text)

        ' Proceed if no error
        If erscMaster.Count = 0 Then

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
            Dim i As Integer = 0, iMax As Integer = dt.Rows.Count

            ' With zero rows the progress bar maximum is 0 and no metadata lookup is made.
            If iMax <> 0 Then
                Dim dtSProcPar As DataTable
                ' The metadata is fetched once per call and reused for every row; if the lookup
                ' fails, the method returns before any row is sent.
                dtSProcPar = GetServerStoredProcParameters("pfSyncPOS_SysTerminalSettingAddNewUpdateExists", erscMaster) ' Execute StoredProc At Server
                If erscMaster.Count > 0 Then Exit Sub
                For Each drMaster As DataRow In dt.Rows

                    i = i + 1 'increase counter

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysTerminalSetting [{i.ToString}/{iMax.ToString}]...")
                    Application.DoEvents()

                    Dim sb As New StringBuilder

                    ' AppendLine ends the procedure name with a line break, and the loop then
                    ' appends the SmartCommandParam placeholders in ORDINAL_POSITION order,
                    ' separated by commas; iCol only suppresses the leading comma. Example:
                    ' placeholders A, B and C at ordinals 1 to 3 give the Exec line followed by a
                    ' line reading "A,B,C".
                    sb.AppendLine($"Exec pfSyncPOS_SysTerminalSettingAddNewUpdateExists ")
                    Dim iCol As Integer = 1
                    For Each drSPparam In dtSProcPar.Select("", "ORDINAL_POSITION")
                        If iCol = 1 Then
                            sb.Append($"{drSPparam("SmartCommandParam").ToString}")

                        Else
                            sb.Append($",{drSPparam("SmartCommandParam").ToString}")

                        End If
                        iCol = iCol + 1
                    Next

                    Dim sbSQL As New StringBuilder

                    ' Generate SQL Command Text
                    Dim sqlCmd As SmartCommand = New SmartCommand(sb.ToString)
                    For Each drSPparam In dtSProcPar.Select("", "ORDINAL_POSITION")
                        Dim sParamName As String = drSPparam("PARAMETER_NAME_ONLY").ToString
                        ' Only procedure parameters whose names match a column of the selected row
                        ' are bound from the row; any other parameter can get a value only from
                        ' the fixed assignments below.
                        If drMaster.Table.Columns.IndexOf(drSPparam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            sqlCmd.SetParameter(sParamName, drMaster(sParamName))
                        End If
                    Next

                    ' Today carries only the date and Now the full timestamp; the socket, location
                    ' and terminal IDs come from this sync object's own state, not from the row.
                    sqlCmd.SetParameter("SyncPOSDate", Today)
                    sqlCmd.SetParameter("SyncPOSDateTime", Now)
                    sqlCmd.SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    sqlCmd.SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    sqlCmd.SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    sqlCmd.SetParameter("IsBackupSync", "Y")
                    sqlCmd.SetParameter("BackupSyncDate", Now)
                    ' GenerateScript(False) turns the command and its bound parameters into script
                    ' text, which a new SmartCommand then executes.
                    sbSQL.AppendLine(sqlCmd.GenerateScript(False))

                    Dim erscSync As New SmartAccErrMsgList
                    Try
                        Dim smc As SmartCommand = New SmartCommand(sbSQL.ToString)
                        smc.ExecuteNonQueryCommand(erscSync)
                        If erscSync.Count > 0 Then erscMaster.Add(erscSync.Text)
                        ' The local row is flagged only while erscSync is empty after the server
                        ' call. A row that did not reach the server stays unflagged and is
                        ' selected again next run, while later rows are still flagged.
                        If erscSync.Count = 0 Then
                            ' Update "IsBackupSync" = 'Y' At Backup POS
                            Dim sqlCmmd As New SqlClient.SqlCommand
                            sqlCmmd.CommandType = CommandType.Text
                            ' The row is matched by Terminal only, so every row sharing that
                            ' Terminal value is flagged; BackupSyncDate here comes from the
                            ' database's GETDATE(), not from the Now sent to the server.
                            sqlCmmd.CommandText = "UPDATE SysTerminalSetting SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE Terminal = @Terminal"
                            Using cmd As SqlClient.SqlCommand = sqlCmmd
                                cmd.Parameters.Add("@Terminal", SqlDbType.NVarChar).Value = drMaster("Terminal").ToString
                                erscSync = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                                If erscSync.Count > 0 Then
                                    erscMaster.Add(erscSync.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        ' An exception on one row is recorded with its full text, and the loop
                        ' still goes on to the next row.
                        erscSync.Add(ex.ToString)
                        erscMaster.Add(erscSync.Text)
                    End Try

                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same flow as DoBackup_SysTerminalSetting, with pfSyncBackupSysSettingSelect as the row
    ''' source, pfSyncPOS_SysSettingAddNewUpdateExists as the server procedure and DownHost as the
    ''' local key.
    ''' </summary>
    Private Sub DoBackup_SysSetting(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysSetting...")

        Dim eRsc As New SmartAccErrMsgList
        Dim sqlCommand As New SmartSQLClientCommand("EXEC pfSyncBackupSysSettingSelect ")
        Dim dt As DataTable
        dt = sqlCommand.ExecuteDataTable(eRsc)
        If eRsc.Count > 0 Then erscMaster.Add(eRsc.Text)

        ' Proceed if no error
        If erscMaster.Count = 0 Then

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
            Dim i As Integer = 0, iMax As Integer = dt.Rows.Count

            If iMax <> 0 Then
                Dim dtSProcPar As DataTable
                dtSProcPar = GetServerStoredProcParameters("pfSyncPOS_SysSettingAddNewUpdateExists", erscMaster) ' Execute StoredProc At Server
                If erscMaster.Count > 0 Then Exit Sub
                For Each drMaster As DataRow In dt.Rows

                    i = i + 1 'increase counter

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysSetting [{i.ToString}/{iMax.ToString}]...")
                    Application.DoEvents()

                    Dim sb As New StringBuilder

                    sb.AppendLine($"Exec pfSyncPOS_SysSettingAddNewUpdateExists ")
                    Dim iCol As Integer = 1
                    For Each drSPparam In dtSProcPar.Select("", "ORDINAL_POSITION")
                        If iCol = 1 Then
                            sb.Append($"{drSPparam("SmartCommandParam").ToString}")

                        Else
                            sb.Append($",{drSPparam("SmartCommandParam").ToString}")

                        End If
                        iCol = iCol + 1
                    Next

                    Dim sbSQL As New StringBuilder

                    ' Generate SQL Command Text
                    Dim sqlCmd As SmartCommand = New SmartCommand(sb.ToString)
                    For Each drSPparam In dtSProcPar.Select("", "ORDINAL_POSITION")
                        Dim sParamName As String = drSPparam("PARAMETER_NAME_ONLY").ToString
                        If drMaster.Table.Columns.IndexOf(drSPparam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            sqlCmd.SetParameter(sParamName, drMaster(sParamName))
                        End If
                    Next

                    sqlCmd.SetParameter("SyncPOSDate", Today)
                    sqlCmd.SetParameter("SyncPOSDateTime", Now)
                    sqlCmd.SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    sqlCmd.SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    sqlCmd.SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    sqlCmd.SetParameter("IsBackupSync", "Y")
                    sqlCmd.SetParameter("BackupSyncDate", Now)
                    sbSQL.AppendLine(sqlCmd.GenerateScript(False))

                    Dim erscSync As New SmartAccErrMsgList
                    Try
                        Dim smc As SmartCommand = New SmartCommand(sbSQL.ToString)
                        smc.ExecuteNonQueryCommand(erscSync)
                        If erscSync.Count > 0 Then erscMaster.Add(erscSync.Text)
                        ' As with terminal settings, the SysSetting row is flagged only after a
                        ' server call that reported no errors.
                        If erscSync.Count = 0 Then
                            ' Update "IsBackupSync" = 'Y' At Backup POS
                            Dim sqlCmmd As New SqlClient.SqlCommand
                            sqlCmmd.CommandType = CommandType.Text
                            ' Matching on DownHost flags every SysSetting row that has that
                            ' DownHost value.
                            sqlCmmd.CommandText = "UPDATE SysSetting SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DownHost = @DownHost"
                            Using cmd As SqlClient.SqlCommand = sqlCmmd
                                cmd.Parameters.Add("@DownHost", SqlDbType.NVarChar).Value = drMaster("DownHost").ToString
                                erscSync = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                                If erscSync.Count > 0 Then
                                    erscMaster.Add(erscSync.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        erscSync.Add(ex.ToString)
                        erscMaster.Add(erscSync.Text)
                    End Try

                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns parameter metadata for a server stored procedure. Callers read PARAMETER_NAME_ONLY,
    ''' SmartCommandParam and ORDINAL_POSITION from it. Lookup errors are added to eRsc.
    ''' </summary>
    Private Function GetServerStoredProcParameters(paramStoredProcName As String, ByRef eRsc As SmartAccErrMsgList) As DataTable
        ' The returned table is whatever ExecuteDataTable gives, even when the lookup fails, so
        ' both callers check eRsc before using it.
        Dim sqlCommand As New SmartCommand("EXEC pfUtilGetStoredProcParameters @StoredProcName#s")
        sqlCommand.SetParameter("StoredProcName", paramStoredProcName)
        Return sqlCommand.ExecuteDataTable(eRsc)
    End Function


End Class
