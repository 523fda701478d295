' Copies the active Lalamove store settings for the POS counter's location from AcLalamoveStore
' into AcLalamoveAPISetting, one row per terminal, then deletes target rows whose terminal is no
' longer in that source set. SynchronizeData compares the POS version and picks one of two
' routines that are otherwise the same; the later routine also writes TradeName. Each routine logs
' a start entry, upserts rows one by one while advancing the progress bar, runs the delete pass
' only while the shared error list is still empty, and logs an end entry that carries any
' collected error text. Errors are appended to the caller's list, not thrown.
Imports DevExpress.XtraEditors
Imports System.Text

Public Class SyncLalamove
    Inherits SmartSync

    ''' <summary>
    ''' Only records the download-all flag in inherited state; no sync work starts until
    ''' SynchronizeData is called.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        MyBase.New()
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' This is a plain string comparison, decided character by character: "2021.3 Build 0149"
        ' and anything that sorts at or before it run V1, while "2021.3 Build 0150", for example,
        ' sorts after it (the '5' beats the '4') and runs V2. The two paths differ only in whether
        ' TradeName is written.
        If SmartUpdaterInfo.Instance.POSVersion <= "2021.3 Build 0149" Then
            SyncLalamove_V1(pbarMaster, eRscMaster)
        Else
            SyncLalamove_V2(pbarMaster, eRscMaster)
        End If
    End Sub

    ''' <summary>
    ''' eRscMaster is ByRef and shared with the caller, so errors already in it on entry also count
    ''' when the delete pass and the end log check it.
    ''' </summary>
    Public Sub SyncLalamove_V1(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Log the start time
        SmartFileLogger.Instance.WriteToLog("Start", $"Lalamove Setting Download ({Me.SyncProcessBatchID})", "", "")

        ' Fetch data from the source system
        Dim sqlCommand As New SmartCommand("SELECT AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey, TradeName FROM AcLalamoveStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        ' Only this location's rows with IsActive = 'Y' form the source set, so a terminal whose
        ' only source rows are inactive counts as absent and is deleted below.
        sqlCommand.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)

        ' Fetch errors go into eRscMaster, and the delete pass checks that list, so a failed fetch
        ' cannot trigger deletes.
        Dim dt As DataTable = sqlCommand.ExecuteDataTable(eRscMaster)

        ' Update progress bar
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the source row count and each loop pass adds one, so the bar is full
        ' after the last upsert; the delete pass does not move it.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the UI repaint between the blocking per-row writes.
            Application.DoEvents()

            Dim sbSQL As New StringBuilder
            ' The IF NOT EXISTS / ELSE batch turns each row into an insert-or-update keyed on
            ' AcTerminalID, so rerunning the sync does not duplicate terminals; if the source
            ' holds two rows for the same terminal, the later one overwrites the earlier.
            sbSQL.AppendLine("IF NOT EXISTS(SELECT 1 FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID)")
            sbSQL.AppendLine("BEGIN")
            sbSQL.AppendLine("    INSERT INTO AcLalamoveAPISetting (AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey)")
            sbSQL.AppendLine("    VALUES (@AcLalamoveStoreID, @AcTerminalID, @POSAddress, @POSLongitude, @POSLatitude, @AcStockIDShipping, @AcStockUOMIDShipping, @LalamoveApiKey, @LalamoveSecret, @ApiVersion, @ApiBaseUrl, @UN_Locode, @GoogleMapApiKey, @IsEnableGoogleMapApiKey)")
            sbSQL.AppendLine("END")
            sbSQL.AppendLine("ELSE ")
            sbSQL.AppendLine("BEGIN")
            sbSQL.AppendLine("    UPDATE AcLalamoveAPISetting SET AcLalamoveStoreID=@AcLalamoveStoreID, AcTerminalID=@AcTerminalID, POSAddress=@POSAddress, POSLongitude=@POSLongitude, POSLatitude=@POSLatitude, AcStockIDShipping=@AcStockIDShipping, AcStockUOMIDShipping=@AcStockUOMIDShipping, LalamoveApiKey=@LalamoveApiKey, LalamoveSecret=@LalamoveSecret, ApiVersion=@ApiVersion, ApiBaseUrl=@ApiBaseUrl, UN_Locode=@UN_Locode, GoogleMapApiKey=@GoogleMapApiKey, IsEnableGoogleMapApiKey=@IsEnableGoogleMapApiKey WHERE AcTerminalID=@AcTerminalID ")
            sbSQL.AppendLine("END")


            ' Generate SQL Command Text
            Dim sqlCmmd As New SqlClient.SqlCommand
            sqlCmmd.CommandType = CommandType.Text
            sqlCmmd.CommandText = sbSQL.ToString
            sqlCmmd.CommandTimeout = 120

            ' The Using block disposes the command after each row, so every source row gets a
            ' fresh SqlCommand and parameter set.
            Using cmd As SqlClient.SqlCommand = sqlCmmd
                ' ToString turns a DBNull text column into an empty string, so null text values
                ' land in the target as empty strings, unlike the two coordinates below.
                cmd.Parameters.Add("@AcLalamoveStoreID", SqlDbType.NVarChar).Value = dr("AcLalamoveStoreID").ToString
                cmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = dr("AcTerminalID").ToString
                cmd.Parameters.Add("@POSAddress", SqlDbType.NVarChar).Value = dr("POSAddress").ToString
                ' A null coordinate is passed through as NULL rather than converted.
                cmd.Parameters.Add("@POSLongitude", SqlDbType.Decimal).Value = If(IsDBNull(dr("POSLongitude")), CObj(DBNull.Value), Convert.ToDecimal(dr("POSLongitude")))
                cmd.Parameters.Add("@POSLatitude", SqlDbType.Decimal).Value = If(IsDBNull(dr("POSLatitude")), CObj(DBNull.Value), Convert.ToDecimal(dr("POSLatitude")))
                cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = dr("AcStockIDShipping").ToString
                cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = dr("AcStockUOMIDShipping").ToString
                cmd.Parameters.Add("@LalamoveApiKey", SqlDbType.NVarChar).Value = dr("LalamoveApiKey").ToString
                cmd.Parameters.Add("@LalamoveSecret", SqlDbType.NVarChar).Value = dr("LalamoveSecret").ToString
                cmd.Parameters.Add("@ApiVersion", SqlDbType.NVarChar).Value = dr("ApiVersion").ToString
                cmd.Parameters.Add("@ApiBaseUrl", SqlDbType.NVarChar).Value = dr("ApiBaseUrl").ToString
                cmd.Parameters.Add("@UN_Locode", SqlDbType.NVarChar).Value = dr("UN_Locode").ToString
                cmd.Parameters.Add("@GoogleMapApiKey", SqlDbType.NVarChar).Value = dr("GoogleMapApiKey").ToString
                cmd.Parameters.Add("@IsEnableGoogleMapApiKey", SqlDbType.NVarChar).Value = dr("IsEnableGoogleMapApiKey").ToString


                ' Execute SQL Command
                Dim erscSync As New SmartAccErrMsgList
                ' Blocking on .Result makes the rows write strictly one after another; a failing
                ' row only adds its error text, and the loop moves on to the next row.
                erscSync = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If erscSync.Count > 0 Then
                    eRscMaster.Add(erscSync.Text)
                End If
            End Using
        Next

        ' Delete from target that is not existing in source
        Dim sb As New StringBuilder
        ' The delete pass reads every terminal now in the target, not only this location's, and
        ' checks each one against the in-memory source table dt.
        Dim sqlCommand2 As New SmartSQLClientCommand("SELECT AcTerminalID FROM AcLalamoveAPISetting")

        Dim dt2 As DataTable
        dt2 = sqlCommand2.ExecuteDataTable(eRscMaster)

        ' Any error so far, including one already in the caller's list on entry, skips the whole
        ' delete pass, so a failed fetch or upsert never removes target rows. If the fetch
        ' succeeds with zero rows, every target row is deleted.
        If eRscMaster.Count = 0 Then
            For Each objrowMaster As DataRow In dt2.Rows
                Dim sqlCommand3 As New SmartCommand("AcTerminalID = @AcTerminalID#s")
                sqlCommand3.SetParameter("AcTerminalID", objrowMaster("AcTerminalID").ToString)
                ' The bound SmartCommand text serves as a DataTable.Select filter on dt, so the
                ' membership test runs in memory with no further query. Example: source terminals
                ' T1 and T2 with target T1 and T3 give an update for T1, an insert for T2 and a
                ' delete for T3.
                Dim drResult As DataRow() = dt.Select(sqlCommand3.GenerateScript(False))
                Dim iRecFound As Integer = drResult.Length

                If iRecFound = 0 Then
                    'Record not found in Source
                    Dim sqlCommand4 As New SmartCommand("DELETE FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID#s")
                    sqlCommand4.SetParameter("AcTerminalID", objrowMaster("AcTerminalID").ToString)
                    ' Deletes are gathered as script lines and sent below as one batch, not one
                    ' call per terminal.
                    sb.AppendLine(sqlCommand4.GenerateScript(sqlCommand4.SQL, False))
                End If
            Next

            ' An empty builder means every target terminal is still in the source, so no delete
            ' call is made.
            If sb.ToString <> String.Empty Then
                Dim erscSync As New SmartAccErrMsgList

                erscSync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sb.ToString).Result
                If erscSync.Count > 0 Then
                    eRscMaster.Add(erscSync.Text)
                End If
            End If
        End If

        ' Log the end time
        If eRscMaster.Count > 0 Then
            ' The end entry repeats all the text in eRscMaster, which may include errors added
            ' before this routine ran.
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"Lalamove Setting Download ({Me.SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Lalamove Setting Download ({Me.SyncProcessBatchID})", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Same flow as V1, with TradeName added to both the insert column list and the update.
    ''' </summary>
    Public Sub SyncLalamove_V2(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Log the start time
        SmartFileLogger.Instance.WriteToLog("Start", $"Lalamove Setting Download ({Me.SyncProcessBatchID})", "", "")

        ' Fetch data from the source system
        Dim sqlCommand As New SmartCommand("SELECT AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey, TradeName FROM AcLalamoveStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        sqlCommand.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)

        Dim dt As DataTable = sqlCommand.ExecuteDataTable(eRscMaster)

        ' Update progress bar
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sbSQL As New StringBuilder
            sbSQL.AppendLine("IF NOT EXISTS(SELECT 1 FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID)")
            sbSQL.AppendLine("BEGIN")
            sbSQL.AppendLine("    INSERT INTO AcLalamoveAPISetting (AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey, TradeName)")
            sbSQL.AppendLine("    VALUES (@AcLalamoveStoreID, @AcTerminalID, @POSAddress, @POSLongitude, @POSLatitude, @AcStockIDShipping, @AcStockUOMIDShipping, @LalamoveApiKey, @LalamoveSecret, @ApiVersion, @ApiBaseUrl, @UN_Locode, @GoogleMapApiKey, @IsEnableGoogleMapApiKey, @TradeName)")
            sbSQL.AppendLine("END")
            sbSQL.AppendLine("ELSE ")
            sbSQL.AppendLine("BEGIN")
            ' TradeName is also overwritten on update, so an existing terminal picks up a changed
            ' trade name on the next run.
            sbSQL.AppendLine("    UPDATE AcLalamoveAPISetting SET AcLalamoveStoreID=@AcLalamoveStoreID, AcTerminalID=@AcTerminalID, POSAddress=@POSAddress, POSLongitude=@POSLongitude, POSLatitude=@POSLatitude, AcStockIDShipping=@AcStockIDShipping, AcStockUOMIDShipping=@AcStockUOMIDShipping, LalamoveApiKey=@LalamoveApiKey, LalamoveSecret=@LalamoveSecret, ApiVersion=@ApiVersion, ApiBaseUrl=@ApiBaseUrl, UN_Locode=@UN_Locode, GoogleMapApiKey=@GoogleMapApiKey, IsEnableGoogleMapApiKey=@IsEnableGoogleMapApiKey, TradeName=@TradeName WHERE AcTerminalID=@AcTerminalID ")
            sbSQL.AppendLine("END")


            ' Generate SQL Command Text
            Dim sqlCmmd As New SqlClient.SqlCommand
            sqlCmmd.CommandType = CommandType.Text
            sqlCmmd.CommandText = sbSQL.ToString
            sqlCmmd.CommandTimeout = 120

            Using cmd As SqlClient.SqlCommand = sqlCmmd
                cmd.Parameters.Add("@AcLalamoveStoreID", SqlDbType.NVarChar).Value = dr("AcLalamoveStoreID").ToString
                cmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = dr("AcTerminalID").ToString
                cmd.Parameters.Add("@POSAddress", SqlDbType.NVarChar).Value = dr("POSAddress").ToString
                ' As in V1, a null coordinate is passed through as NULL.
                cmd.Parameters.Add("@POSLongitude", SqlDbType.Decimal).Value = If(IsDBNull(dr("POSLongitude")), CObj(DBNull.Value), Convert.ToDecimal(dr("POSLongitude")))
                cmd.Parameters.Add("@POSLatitude", SqlDbType.Decimal).Value = If(IsDBNull(dr("POSLatitude")), CObj(DBNull.Value), Convert.ToDecimal(dr("POSLatitude")))
                cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = dr("AcStockIDShipping").ToString
                cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = dr("AcStockUOMIDShipping").ToString
                cmd.Parameters.Add("@LalamoveApiKey", SqlDbType.NVarChar).Value = dr("LalamoveApiKey").ToString
                cmd.Parameters.Add("@LalamoveSecret", SqlDbType.NVarChar).Value = dr("LalamoveSecret").ToString
                cmd.Parameters.Add("@ApiVersion", SqlDbType.NVarChar).Value = dr("ApiVersion").ToString
                cmd.Parameters.Add("@ApiBaseUrl", SqlDbType.NVarChar).Value = dr("ApiBaseUrl").ToString
                cmd.Parameters.Add("@UN_Locode", SqlDbType.NVarChar).Value = dr("UN_Locode").ToString
                cmd.Parameters.Add("@GoogleMapApiKey", SqlDbType.NVarChar).Value = dr("GoogleMapApiKey").ToString
                cmd.Parameters.Add("@IsEnableGoogleMapApiKey", SqlDbType.NVarChar).Value = dr("IsEnableGoogleMapApiKey").ToString
                ' A null TradeName is stored as an empty string, like the other text columns.
                cmd.Parameters.Add("@TradeName", SqlDbType.NVarChar).Value = dr("TradeName").ToString

                ' Execute SQL Command
                Dim erscSync As New SmartAccErrMsgList
                erscSync = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If erscSync.Count > 0 Then
                    eRscMaster.Add(erscSync.Text)
                End If
            End Using
        Next

        ' Delete from target that is not existing in source
        Dim sb As New StringBuilder
        Dim sqlCommand2 As New SmartSQLClientCommand("SELECT AcTerminalID FROM AcLalamoveAPISetting")

        Dim dt2 As DataTable
        dt2 = sqlCommand2.ExecuteDataTable(eRscMaster)

        ' As in V1, any error in the shared list skips deletion, while a successful empty fetch
        ' deletes every target terminal.
        If eRscMaster.Count = 0 Then
            For Each objrowMaster As DataRow In dt2.Rows
                Dim sqlCommand3 As New SmartCommand("AcTerminalID = @AcTerminalID#s")
                sqlCommand3.SetParameter("AcTerminalID", objrowMaster("AcTerminalID").ToString)
                Dim drResult As DataRow() = dt.Select(sqlCommand3.GenerateScript(False))
                Dim iRecFound As Integer = drResult.Length

                If iRecFound = 0 Then
                    'Record not found in Source
                    Dim sqlCommand4 As New SmartCommand("DELETE FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID#s")
                    sqlCommand4.SetParameter("AcTerminalID", objrowMaster("AcTerminalID").ToString)
                    sb.AppendLine(sqlCommand4.GenerateScript(sqlCommand4.SQL, False))
                End If
            Next

            If sb.ToString <> String.Empty Then
                Dim erscSync As New SmartAccErrMsgList
                erscSync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sb.ToString).Result
                If erscSync.Count > 0 Then
                    eRscMaster.Add(erscSync.Text)
                End If
            End If
        End If

        ' Log the end time
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"Lalamove Setting Download ({Me.SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Lalamove Setting Download ({Me.SyncProcessBatchID})", "", "")
        End If
    End Sub

End Class
