' Copies salesmen in both directions between two databases: the one reached through SmartSQLClient
' (table AcSm) and the one reached through SmartCommand (table AcSalesman). Rows from
' pfSyncAcSmSelect whose Code is not yet in AcSalesman are inserted there, and each successful
' insert marks the source AcSm row IsNew = 'N'. The location's salesmen are then read back and
' upserted into AcSm. Finally, AcSm codes missing from that read-back are deleted, but only when
' the shared error list is still empty. Progress is reported through pbarMaster, and all failures
' are collected in eRscMaster.
Imports System.Data.SqlClient
Imports System.Text

Public Class SyncSalesman
    Inherits SmartSync

    ''' <summary>
    ''' Only stores the flag in the inherited IsFreshDownloadAll; SynchronizeData does not read it.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", "Salesman Download" & " (" & SyncProcessBatchID & ")", String.Empty, String.Empty)

        ' The POS counter is used as AcLocationID, both when inserting salesmen and when selecting
        ' them back, so it limits the read-back to this location.
        Dim strSQLClientPOSCounter As String = SmartSQLClient.Instance.GetPOSCounterUpload
        Dim cmdSelect As SmartSQLClientCommand = New SmartSQLClientCommand("Exec pfSyncAcSmSelect")
        dtServerData = cmdSelect.ExecuteDataTable(eRscMaster)
        'filter data
        Dim strSQL As New StringBuilder
        ' dtTemp is the same object as dtServerData, not a copy, so the rows removed below also
        ' disappear from dtServerData.
        Dim dtTemp As DataTable = dtServerData
        Dim scmdDt As New SmartCommand("SELECT AcSalesmanID FROM AcSalesman")
        Dim dtAcSM = scmdDt.ExecuteDataTable(eRscMaster)
        ' For each existing AcSalesmanID, every server row with a matching Code is marked deleted.
        ' Example: the server returns 10 rows and 3 of their codes already exist, so 7 rows remain
        ' to insert.
        For Each dr As DataRow In dtAcSM.Rows
            For Each drTemp As DataRow In dtTemp.Rows
                If drTemp("Code") = dr("AcSalesmanID") Then
                    drTemp.Delete()
                End If
            Next
            ' AcceptChanges physically removes the rows marked deleted, so later passes and the
            ' insert loop no longer see them.
            dtTemp.AcceptChanges()
        Next
        ' **** Insert into table ****
        'Progress Bar
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' Because dtServerData is dtTemp, this maximum is the filtered count (7 in the example
        ' above), which matches the number of insert iterations.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each dr As DataRow In dtTemp.Rows
            'Progress Bar
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Each salesman is sent with fixed defaults: group "NA", empty contact and address
            ' fields, Stamp 0 and Active "Y". Only code, name, audit columns and commission come
            ' from the server row.
            Dim scmd As New SmartCommand("Exec pfSyncAcSalesmanAddNewUpdateExists @AcLocationID#s, @AcSalesmanID#s, @AcSalesmanName#s, @AcSalesmanGroupID#s, @SmPhoneNumber#s, @SmEmail#s, @SmCountry#s, @SmRegion#s, @SmCity#s, @SmPostalCode#s, @SmAddress#s, @SmNotes#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n, @Active#s, @CommissionPercentage#n")
            With scmd
                .SetParameter("AcLocationID", strSQLClientPOSCounter)
                .SetParameter("AcSalesmanID", dr("Code").ToString)
                .SetParameter("AcSalesmanName", dr("Name").ToString)
                .SetParameter("AcSalesmanGroupID", "NA")
                'salesman tidak punya 
                .SetParameter("SmPhoneNumber", String.Empty)
                .SetParameter("SmEmail", String.Empty)
                .SetParameter("SmCountry", String.Empty)
                .SetParameter("SmRegion", String.Empty)
                .SetParameter("SmCity", String.Empty)
                .SetParameter("SmPostalCode", String.Empty)
                .SetParameter("SmAddress", String.Empty)
                .SetParameter("SmNotes", String.Empty)
                .SetParameter("CreateBy", dr("CreateBy").ToString)
                .SetParameter("CreateDate", dr("CreateDate").ToString)
                .SetParameter("EditBy", dr("EditBy").ToString)
                .SetParameter("EditDate", dr("EditDate").ToString)
                .SetParameter("Stamp", 0)
                .SetParameter("Active", "Y")
                .SetParameter("CommissionPercentage", dr("Commission").ToString)
                ' Clearing the builder means each generated script holds only this row's
                ' statement.
                strSQL.Clear()
                strSQL.AppendLine(.GenerateScript(.SQL, False))
            End With

            'addition, additional field to avoid update on client that is already uploaded to the table
            Dim eMsg As New SmartAccErrMsgList
            Try
                Dim cmdTemp = New SmartCommand(strSQL.ToString)
                Dim vErrCountBefore As Integer = eRscMaster.Count
                cmdTemp.ExecuteNonQueryCommand(eRscMaster)
                ' A salesman is marked IsNew = 'N' only when its own upload added no errors to
                ' eRscMaster.
                If eRscMaster.Count = vErrCountBefore Then
                    Dim cmdUpdate = New SmartSQLClientCommand("Update AcSm Set IsNew = 'N' Where Code = @Code#s")
                    cmdUpdate.SetParameter("Code", dr("Code").ToString)
                    ' Errors from marking IsNew go into eMsg first and are copied to eRscMaster
                    ' only if there are any.
                    cmdUpdate.ExecuteNonQueryCommandAsync(eMsg)
                    If eMsg.Count > 0 Then
                        eRscMaster.Add(eMsg.Text)
                    End If
                End If
            Catch ex As Exception
                ' An exception is recorded and the loop continues with the next salesman, so one
                ' bad row does not stop the rest.
                eMsg.Add(ex.ToString)
                eRscMaster.Add(eMsg.Text)
            End Try

        Next

        'SELECT SYNC AcSm TO SQLDB
        Dim cmdSelectAcSalesman = New SmartCommand("Exec pfSyncAcSalesmanSelect @AcLocationID#s")
        cmdSelectAcSalesman.SetParameter("AcLocationID", strSQLClientPOSCounter)
        ' dt, the salesmen stored for this location, drives both the upsert into AcSm and the
        ' orphan check further down.
        Dim dt As DataTable = cmdSelectAcSalesman.ExecuteDataTable(eRscMaster)

        'Progress Bar
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each dr As DataRow In dt.Rows
            'Progress Bar
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' These are typed parameters to a stored procedure. @IsNew is forced to "N", so rows
            ' written back here are not treated as new by the insert step above.
            Dim cmd As New SqlClient.SqlCommand
            cmd.CommandType = System.Data.CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcSmAddNewUpdateExists"
            Using sqlCommand = cmd
                sqlCommand.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr("AcSalesmanID")
                sqlCommand.Parameters.Add("@Name", SqlDbType.NVarChar).Value = dr("AcSalesmanName")
                sqlCommand.Parameters.Add("@Commission", SqlDbType.Decimal).Value = dr("CommissionPercentage")
                sqlCommand.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                sqlCommand.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                sqlCommand.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                sqlCommand.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                sqlCommand.Parameters.Add("@Active", SqlDbType.NVarChar).Value = dr("Active")
                sqlCommand.Parameters.Add("@IsNew", SqlDbType.NVarChar).Value = "N"
                Dim eRsc As New SmartAccErrMsgList
                Dim result As SmartAccErrMsgList
                result = New SmartAccErrMsgList
                ' .Result blocks until the asynchronous execution finishes, so rows are written
                ' one at a time, in order.
                result = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCommand).Result
                If result.Count > 0 Then
                    eRscMaster.Add(result.Text)
                End If
            End Using
        Next

        'delete data in AcSM if not exists in server
        Dim sb As New StringBuilder
        Dim cmdSelectAcSm As New SmartSQLClientCommand("SELECT Code FROM AcSm")
        dtAcSm = cmdSelectAcSm.ExecuteDataTable(eRscMaster)
        ' eRscMaster is passed ByRef and may already hold errors from the caller, so any earlier
        ' failure in this run or before it skips the deletion step entirely. This avoids deleting
        ' rows on the basis of an incomplete dt.
        If eRscMaster.Count = 0 Then
            For Each drAcSm As DataRow In dtAcSm.Rows
                Dim cmdAcSmSelect = New SmartCommand("AcSalesmanID = @Code#s")
                cmdAcSmSelect.SetParameter("Code", drAcSm("Code").ToString)
                ' The generated script is used as a DataTable.Select filter over dt. An empty
                ' result means the AcSm code has no matching AcSalesmanID, so it is queued for
                ' deletion.
                Dim drAcSalesman() As DataRow = dt.Select(cmdAcSmSelect.GenerateScript(cmdAcSmSelect.SQL, False))
                If drAcSalesman.Length = 0 Then
                    Dim cmdDeleteAcSm As New SmartCommand("DELETE FROM AcSm Where Code = @Code#s")
                    cmdDeleteAcSm.SetParameter("Code", drAcSm("Code").ToString)
                    sb.AppendLine(cmdDeleteAcSm.GenerateScript(cmdDeleteAcSm.SQL, False))
                End If
            Next

            ' All deletes are sent as one script, and only when at least one code was queued.
            If sb.ToString <> String.Empty Then
                Dim result As SmartAccErrMsgList
                result = New SmartAccErrMsgList
                result = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
                If result.Count > 0 Then
                    eRscMaster.Add(result.Text)
                End If
            End If
        End If

        ' The end entry carries the collected error text whenever any step, or the caller, added
        ' errors.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" & vbNewLine & eRscMaster.Text, "Salesman Download" & " (" & SyncProcessBatchID & ")", String.Empty, String.Empty)
        Else
            SmartFileLogger.Instance.WriteToLog("End", "Salesman Download" & " (" & SyncProcessBatchID & ")", String.Empty, String.Empty)
        End If

    End Sub

End Class
