''' <summary>
''' Copies the cash in/out rows returned by pfSyncAcCashInOutSelect into AcCashInOut, one row at a
''' time, stamping each with this counter's location ID. Each row is built into an insert script and
''' run. When the insert succeeds, pfSyncAcCashInOutUpdateSync marks that document number as synced.
''' A primary key violation counts as success only when the stored DocumentTime matches the local
''' one. Every other failure is added to the caller's error list, which is written to the file log
''' together with the batch ID from the base class.
''' </summary>
Public Class SyncCashInOut
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start entry uses the same label and batch ID as the end entry written after the
        ' loop, so the two can be paired in the log.
        SmartFileLogger.Instance.WriteToLog("Start", $"{"Cash In/Out Upload"} ({SyncProcessBatchID})", "", "")
        '======================== Upload Data ========================
        Dim AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload
        Dim AcCompanyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload

        Dim sc As New SmartSQLClientCommand("Exec pfSyncAcCashInOutSelect")

        ' Errors from the select go into the caller's list. The result replaces the inherited
        ' dtServerData.
        dtServerData = sc.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar's maximum is the row count, so the position reaches it on the last row. With no
        ' rows the loop is skipped and only the end entry is logged.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each R As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the form repaint and respond while this loop runs synchronously.
            System.Windows.Forms.Application.DoEvents()

            Dim scriptSQL As New Text.StringBuilder
            ' Every value is passed as text through ToString, so a DBNull column becomes an empty
            ' string. The source column Terminal feeds the AcTerminalID parameter.
            Dim cmd As New SmartCommand("Exec pfSyncAcCashInOutInsert @AcLocationID#s, @DocumentNo#s, @DocumentDate#d, @DocumentTime#t, @CashierId#s, @SupervisorId#s, @Amount#n, @CshInOut#s, @AcTerminalID#s, @Notes#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t ")
            With cmd
                .SetParameter("AcLocationID", AcLocationID)
                .SetParameter("DocumentNo", R("DocumentNo").ToString)
                .SetParameter("DocumentDate", R("DocumentDate").ToString)
                .SetParameter("DocumentTime", R("DocumentTime").ToString)
                .SetParameter("CashierId", R("CashierId").ToString)
                .SetParameter("SupervisorId", R("SupervisorId").ToString)
                .SetParameter("Amount", R("Amount").ToString)
                .SetParameter("CshInOut", R("CshInOut").ToString)
                .SetParameter("AcTerminalID", R("Terminal").ToString)
                .SetParameter("Notes", R("Notes").ToString)
                .SetParameter("CreateBy", R("CreateBy").ToString)
                .SetParameter("CreateDate", R("CreateDate").ToString)
                .SetParameter("EditBy", R("EditBy").ToString)
                .SetParameter("EditDate", R("EditDate").ToString)
                ' The command is only used to render script text, which is then run as a separate
                ' command inside the Try.
                scriptSQL.AppendLine(.GenerateScript(.SQL, False))
            End With
            ' Declared outside the Try so the Catch can still add the exception to it.
            Dim eRsc As New SmartAccErrMsgList
            Try
                Dim sm As New SmartCommand(scriptSQL.ToString)
                Dim scErr As New SmartAccErrMsgList
                sm.ExecuteNonQueryCommand(scErr)

                ' A row is marked synced only after a clean insert. Rows whose insert failed are
                ' left unmarked.
                If scErr.Count = 0 Then
                    Dim sqlcmd As New SqlClient.SqlCommand
                    sqlcmd.CommandType = CommandType.StoredProcedure
                    sqlcmd.CommandText = "pfSyncAcCashInOutUpdateSync"
                    Using sqlcmd
                        'Parameters
                        sqlcmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = R("DocumentNo")

                        ' Result blocks until the call finishes. Any exception it raises is caught
                        ' below and reported with this row.
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                        If eRsc.Count > 0 Then
                            eRscMaster.Add(eRsc.Text)
                        End If
                    End Using
                Else
                    ' The duplicate is detected by matching the error message text, so any other
                    ' error goes straight to the error list.
                    If scErr.Text.Contains("Violation of PRIMARY KEY constraint 'PK_AcCashInOut'") Then
                        Dim sm1 = New SmartCommand("Select DocumentTime From AcCashInOut Where AcLocationID=@AcLocationID#s And DocumentNo=@DocumentNo#s")
                        sm1.SetParameter("AcLocationID", AcLocationID)
                        sm1.SetParameter("DocumentNo", R("DocumentNo").ToString)
                        Dim scErr1 = New SmartAccErrMsgList
                        Dim retdt = sm1.ExecuteDataTable(scErr1)
                        ' If the lookup fails or returns no row, the record is not marked synced
                        ' and the error is reported.
                        If retdt IsNot Nothing AndAlso retdt.Rows.Count > 0 Then
                            ' The times are compared as strings. If the stored time text equals
                            ' the local one, the row is taken as already uploaded and is marked
                            ' synced. Otherwise the same document number holds a different record,
                            ' and the error is reported.
                            If retdt.Rows(0).Item(0).ToString = R("DocumentTime").ToString Then
                                Dim sqlcmd As New SqlClient.SqlCommand
                                sqlcmd.CommandType = CommandType.StoredProcedure
                                sqlcmd.CommandText = "pfSyncAcCashInOutUpdateSync"
                                Using sqlcmd
                                    'Parameters
                                    sqlcmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = R("DocumentNo")

                                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcmd).Result
                                    If eRsc.Count > 0 Then
                                        eRscMaster.Add(eRsc.Text)
                                    End If
                                End Using
                            Else
                                ' Each error entry starts with the document number and ends with a
                                ' carriage return.
                                eRscMaster.Add(R("DocumentNo").ToString & " - " & scErr.Text & vbCr)
                            End If
                        Else
                            eRscMaster.Add(R("DocumentNo").ToString & " - " & scErr.Text & scErr1.Text & vbCr)
                        End If
                    Else
                        eRscMaster.Add(R("DocumentNo").ToString & " - " & scErr.Text & vbCr)
                    End If
                End If
            Catch ex As Exception
                eRsc.Add(ex.ToString)
                eRscMaster.Add(eRsc.Text)
            End Try
        Next

        ' The list may already contain errors the caller added before this call, and those are
        ' logged here too.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"Cash In/Out Upload"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"{"Cash In/Out Upload"} ({SyncProcessBatchID})", "", "")
        End If
        '==============================================================
    End Sub
End Class
