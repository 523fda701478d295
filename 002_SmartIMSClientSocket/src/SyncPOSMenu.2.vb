' Downloads the point-of-sale menu layout for this counter's location from the server and replaces
' the local copies wholesale. The constructor's flag decides whether SynchronizeData first checks
' for changes since the last recorded sync or always reloads. When menus exist for the location,
' four result sets are pulled in a fixed order: menus, categories, category placements and item
' placements. Each stage truncates its local table, re-inserts row by row through stored
' procedures and resets the shared progress bar to its own row count. Errors collect in the
' caller's list, and a non-empty list skips the later stages.
Imports SmartAccLibrary.SmartAcc
Imports DevExpress.XtraEditors
Imports System.Text

Public Class SyncPOSMenu
    Inherits SmartSync

    ''' <summary>
    ''' Passing True skips the change check in SynchronizeData, so the server data is reloaded on
    ''' every run.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs synchronously, because every async call is awaited with .Result and the calling thread
    ''' blocks on each statement. eRscMaster is ByRef because several steps replace the list with
    ''' the one returned by a truncate, and the caller sees that final list.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS Menu Download ({SyncProcessBatchID})", "", "")

        ' The location that filters the change check and every server fetch below.
        Dim _AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload
        If Not IsFreshDownloadAll Then
            Dim _s As New StringBuilder
            ' Distinct 1 yields at most one row, present when any menu, category placement, item
            ' placement or menu-company row for the location was edited after this socket's
            ' 'POSMenu' SyncDate. If no sync row exists, the subquery is NULL, every comparison is
            ' unknown and no row returns, so the run exits as if nothing changed.
            _s.AppendLine("Select Distinct 1 As rCount")
            _s.AppendLine("From AcPOSMenu pm Join AcPOSMenuCategoryAs cat On pm.AcPOSMenuID=cat.AcPOSMenuID And pm.AcCompanyID=cat.AcCompanyID")
            _s.AppendLine("Join AcPOSMenuCategoryItemAs item On cat.AcPOSMenuCategoryAsID=item.AcPOSMenuCategoryAsID")
            _s.AppendLine("Join AcPOSMenuCompany com On com.AcPOSMenuID=pm.AcPOSMenuID")
            _s.AppendLine("Where com.AcLocationID=@AcLocationID#s")
            _s.AppendLine("And (pm.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            _s.AppendLine("Or cat.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            _s.AppendLine("Or item.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu')")
            _s.AppendLine("Or com.EditDate>(Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s and AcClientSocketSyncID='POSMenu'))")

            Dim cmd As New SmartCommand(_s.ToString)
            cmd.SetParameter("AcLocationID", _AcLocationID)
            cmd.SetParameter("AcClientSocketID", AcClientSocketID)
            Dim dt = cmd.ExecuteDataTable(eRscMaster)

            ' An empty result and a failed check both fill the progress bar and leave without
            ' downloading; neither early exit writes the End log entry.
            If eRscMaster.Count = 0 Then
                If dt.Rows.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                    Exit Sub
                End If
            Else
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                Exit Sub
            End If

        End If


        ' The menus assigned to this location are kept in dtServerData; whether it has rows
        ' decides between the reload and the clear-out branch below.
        Dim cmdServer As New SmartCommand("Exec pfSyncAcPosMenuCompanySelect @AcLocationID#s")
        cmdServer.SetParameter("AcLocationID", _AcLocationID)
        dtServerData = cmdServer.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            If dtServerData.Rows.Count > 0 Then
                ' The truncate's result replaces eRscMaster, so the per-row insert errors below
                ' are appended to that list.
                eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenu").Result
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Each stage restarts the bar at 0 with its own row count as the maximum; with 5
                ' menu rows the bar reads 1 through 5 as each row's insert begins.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
                For Each dr As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' Lets pending window messages run between rows so the progress bar can
                    ' repaint when this executes on the UI thread.
                    Application.DoEvents()

                    Using Sc As New System.Data.SqlClient.SqlCommand
                        Sc.CommandType = CommandType.StoredProcedure
                        Sc.CommandText = "pfSyncAcPOSMenuInsert"
                        Sc.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr("AcPOSMenuID")
                        Sc.Parameters.Add("@Description", SqlDbType.NVarChar).Value = dr("AcPOSMenuDesc")
                        Dim eScErrMsg As New SmartAccErrMsgList
                        eScErrMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Sc).Result
                        ' A failing row adds its message and the loop moves on, so one bad row
                        ' does not stop the rest of the stage.
                        If eScErrMsg.Count > 0 Then
                            eRscMaster.Add(eScErrMsg.Text)
                        End If
                    End Using
                Next

                cmdServer.SQL = "Exec pfSyncAcPosMenuCategorySelect @AcLocationID#s"
                cmdServer.SetParameter("AcLocationID", _AcLocationID)
                Dim dtData As DataTable = cmdServer.ExecuteDataTable(eRscMaster)
                ' Runs only if the fetch and every earlier step, including each menu insert, left
                ' no error. Otherwise this stage and the ones after it are skipped, and their
                ' local tables keep their previous rows.
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
                    ' The truncate happens after the bar is reset, and its result again replaces
                    ' the error list that row failures are added to.
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenuCategory").Result
                    For Each dr As DataRow In dtData.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        Using Sc As New System.Data.SqlClient.SqlCommand
                            Sc.CommandType = CommandType.StoredProcedure
                            Sc.CommandText = "pfSyncAcPOSMenuCategoryInsert"
                            Sc.Parameters.Add("@AcPOSMenuCategoryID", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryID")
                            Sc.Parameters.Add("@AcPOSMenuCategoryDesc", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryDesc")
                            Sc.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                            Sc.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                            Sc.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                            Sc.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                            Sc.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")
                            Dim eScErrMsg As New SmartAccErrMsgList
                            eScErrMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Sc).Result
                            If eScErrMsg.Count > 0 Then
                                eRscMaster.Add(eScErrMsg.Text)
                            End If
                        End Using
                    Next
                End If

                ' Category placements, meaning which category sits at which page and position in
                ' each menu, are rebuilt into AcPosCatMenu.
                cmdServer.SQL = "Exec pfSyncAcPosMenuCategoryAsSelect @AcLocationID#s"
                cmdServer.SetParameter("AcLocationID", _AcLocationID)
                dtData = cmdServer.ExecuteDataTable(eRscMaster)
                ' The same gate applies here: an error from the category stage, or from this
                ' fetch, skips this stage and the next.
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosCatMenu").Result
                    For Each dr As DataRow In dtData.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Using Sc As New System.Data.SqlClient.SqlCommand
                            Sc.CommandType = CommandType.StoredProcedure
                            Sc.CommandText = "pfSyncAcPOSCatMenuInsert"
                            Sc.Parameters.Add("@Menu", SqlDbType.NVarChar).Value = dr("AcPOSMenuID")
                            Sc.Parameters.Add("@Page", SqlDbType.Int).Value = dr("MenuPageNumber")
                            Sc.Parameters.Add("@Position", SqlDbType.Int).Value = dr("PositionInPage")
                            Sc.Parameters.Add("@Category", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryID")
                            Dim eScErrMsg As New SmartAccErrMsgList
                            eScErrMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Sc).Result
                            If eScErrMsg.Count > 0 Then
                                eRscMaster.Add(eScErrMsg.Text)
                            End If
                        End Using
                    Next
                End If

                ' The last stage places items by stock barcode within a menu and category, with
                ' their own page and position, and rebuilds them into AcPosItemMenu.
                cmdServer.SQL = "Exec pfSyncAcPosMenuCategoryItemAsSelect @AcLocationID#s"
                cmdServer.SetParameter("AcLocationID", _AcLocationID)
                dtData = cmdServer.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
                    eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosItemMenu").Result
                    For Each dr As DataRow In dtData.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        Using Sc As New System.Data.SqlClient.SqlCommand
                            Sc.CommandType = CommandType.StoredProcedure
                            Sc.CommandText = "pfSyncAcPosItemMenuInsert"
                            Sc.Parameters.Add("@Barcode", SqlDbType.NVarChar).Value = dr("StockBarcode")
                            Sc.Parameters.Add("@Menu", SqlDbType.NVarChar).Value = dr("AcPOSMenuID")
                            Sc.Parameters.Add("@Category", SqlDbType.NVarChar).Value = dr("AcPOSMenuCategoryID")
                            Sc.Parameters.Add("@Page", SqlDbType.Int).Value = dr("ItemPageNumber")
                            Sc.Parameters.Add("@Position", SqlDbType.Int).Value = dr("ItemPositionInPage")
                            Dim eScErrMsg As New SmartAccErrMsgList
                            eScErrMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Sc).Result
                            If eScErrMsg.Count > 0 Then
                                eRscMaster.Add(eScErrMsg.Text)
                            End If
                        End Using
                    Next
                End If
            Else
                ' With no menus assigned to the location, these three tables are emptied in one
                ' batch so the counter shows no menu; AcPOSMenuCategory is not included and keeps
                ' its rows.
                eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPOSMenu;" & _
                                                                          "Truncate Table AcPosCatMenu;" & _
                                                                          "Truncate Table AcPosItemMenu").Result
            End If
        End If

        ' The End entry carries the accumulated error text when any step reported a failure.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS Menu Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS Menu Download ({SyncProcessBatchID})", "", "")
        End If
    End Sub

End Class
