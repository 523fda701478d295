' Downloads this POS location's Lalamove delivery settings from the AcLalamoveStore table and
' mirrors them into the local AcLalamoveAPISetting table, one row per terminal. SynchronizeData
' picks one of two routines by the POS version. Both read the active store rows, upsert each row
' by AcTerminalID, then delete local settings whose terminal is no longer among the downloaded
' rows. Errors are not thrown; they are collected in the caller's eRscMaster list, which also
' decides whether the delete step runs and what the closing log entry says. The progress bar moves
' one step per downloaded row.
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Linq
Imports System.Data.Odbc
Imports System.Timers
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid


Imports SmartAccLibrary.SmartAccLib
Imports SmartIMSClientSocket.SmartSyncErrMsgHelper
Imports SmartIMSClientSocket.SmartFileLogger
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Extensions
Imports SmartIMSClientSocket.SmartIMS3ClientModule
Imports SmartIMSClientSocket.SmartIMS3ClientExtension
Imports SmartIMSClientSocket.SmartClientModule
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors


Public Class SyncLalamove
    Inherits SmartSync

    ''' <summary>
    ''' Entry point for this sync step. It sends eRscMaster ByRef to the chosen routine, so the
    ''' caller sees every error that routine appends.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' This is a string comparison, not a numeric one, so "2021.4 Build 0001" counts as greater
        ' than "2021.3 Build 0149" and takes the V2 path. A version equal to the literal takes V1.
        If SmartUpdaterInfo.Instance().POSVersion > "2021.3 Build 0149" Then
            SyncLalamove_V2(pbarMaster, eRscMaster)
        Else
            SyncLalamove_V1(pbarMaster, eRscMaster)
        End If
    End Sub

    ''' <summary>
    ''' Stores the caller's choice in the inherited IsFreshDownloadAll member. Neither sync routine
    ''' below reads it.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

#Region "SyncLalamove_V1"
    ''' <summary>
    ''' Upserts every active store row for this location into AcLalamoveAPISetting, then removes
    ''' local rows for terminals that were not downloaded. The TradeName column is selected but
    ''' never written here.
    ''' </summary>
    Public Sub SyncLalamove_V1(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Lalamove Setting Download", SyncProcessBatchID), "", "")

        Dim oCmd As SmartCommand = Nothing
        Dim oDs As DataTable = Nothing
        Dim ErrorException As SmartAccErrMsgList = Nothing

        oCmd = New SmartCommand("SELECT AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey, TradeName FROM AcLalamoveStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        ' The location filter comes from GetPOSCounterDownload, so only the store rows for that
        ' location count as the source of truth for the later delete step.
        oCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload())
        ' Query errors are appended to eRscMaster rather than raised. That list is checked later
        ' before any delete is allowed.
        oDs = oCmd.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the row count, so after the loop the bar is full. For 3 rows the
        ' position goes 1, 2, 3.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, oDs.Rows.Count)

        For Each row As DataRow In oDs.Rows
            ' The position is read straight from the control and passed to the helper, which sets
            ' it.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the form handle pending messages, such as repainting the progress bar, between
            ' rows.
            System.Windows.Forms.Application.DoEvents()

            Dim sql As New System.Text.StringBuilder
            ' The script is a single-statement upsert keyed on AcTerminalID. If two downloaded
            ' rows share a terminal, the later row overwrites the earlier one, so the table keeps
            ' one row per terminal.
            sql.AppendLine("IF NOT EXISTS(SELECT 1 FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID)")
            sql.AppendLine("BEGIN")
            sql.AppendLine("    INSERT INTO AcLalamoveAPISetting (AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey)")
            sql.AppendLine("    VALUES (@AcLalamoveStoreID, @AcTerminalID, @POSAddress, @POSLongitude, @POSLatitude, @AcStockIDShipping, @AcStockUOMIDShipping, @LalamoveApiKey, @LalamoveSecret, @ApiVersion, @ApiBaseUrl, @UN_Locode, @GoogleMapApiKey, @IsEnableGoogleMapApiKey)")
            sql.AppendLine("END")
            sql.AppendLine("ELSE ")
            sql.AppendLine("BEGIN")
            sql.AppendLine("    UPDATE AcLalamoveAPISetting SET AcLalamoveStoreID=@AcLalamoveStoreID, AcTerminalID=@AcTerminalID, POSAddress=@POSAddress, POSLongitude=@POSLongitude, POSLatitude=@POSLatitude, AcStockIDShipping=@AcStockIDShipping, AcStockUOMIDShipping=@AcStockUOMIDShipping, LalamoveApiKey=@LalamoveApiKey, LalamoveSecret=@LalamoveSecret, ApiVersion=@ApiVersion, ApiBaseUrl=@ApiBaseUrl, UN_Locode=@UN_Locode, GoogleMapApiKey=@GoogleMapApiKey, IsEnableGoogleMapApiKey=@IsEnableGoogleMapApiKey WHERE AcTerminalID=@AcTerminalID ")
            sql.AppendLine("END")

            Dim sqlCmd As New SqlCommand
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.CommandText = sql.ToString()
            ' Allows each upsert up to 120 seconds before the command times out.
            sqlCmd.CommandTimeout = 120
            ' The Using block disposes the command at the end of each row, and the next iteration
            ' builds a fresh one.
            Using cmd As SqlCommand = sqlCmd
                ' ToString turns a DBNull text column into "", so text settings are stored as
                ' empty strings, never NULL.
                cmd.Parameters.Add("@AcLalamoveStoreID", SqlDbType.NVarChar).Value = row("AcLalamoveStoreID").ToString
                cmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = row("AcTerminalID").ToString
                cmd.Parameters.Add("@POSAddress", SqlDbType.NVarChar).Value = row("POSAddress").ToString
                ' A missing coordinate is passed through as NULL rather than converted.
                cmd.Parameters.Add("@POSLongitude", SqlDbType.Decimal).Value = If(IsDBNull(row("POSLongitude")), CObj(DBNull.Value), Convert.ToDecimal(row("POSLongitude")))
                cmd.Parameters.Add("@POSLatitude", SqlDbType.Decimal).Value = If(IsDBNull(row("POSLatitude")), CObj(DBNull.Value), Convert.ToDecimal(row("POSLatitude")))
                cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = row("AcStockIDShipping").ToString
                cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = row("AcStockUOMIDShipping").ToString
                cmd.Parameters.Add("@LalamoveApiKey", SqlDbType.NVarChar).Value = row("LalamoveApiKey").ToString
                cmd.Parameters.Add("@LalamoveSecret", SqlDbType.NVarChar).Value = row("LalamoveSecret").ToString
                cmd.Parameters.Add("@ApiVersion", SqlDbType.NVarChar).Value = row("ApiVersion").ToString
                cmd.Parameters.Add("@ApiBaseUrl", SqlDbType.NVarChar).Value = row("ApiBaseUrl").ToString
                cmd.Parameters.Add("@UN_Locode", SqlDbType.NVarChar).Value = row("UN_Locode").ToString
                cmd.Parameters.Add("@GoogleMapApiKey", SqlDbType.NVarChar).Value = row("GoogleMapApiKey").ToString
                ' The flag is copied as text, exactly as it is held in the source row.
                cmd.Parameters.Add("@IsEnableGoogleMapApiKey", SqlDbType.NVarChar).Value = row("IsEnableGoogleMapApiKey").ToString

                ErrorException = New SmartAccErrMsgList
                ' Result blocks until the async call finishes. A failure comes back as an error
                ' list, is appended to eRscMaster, and the loop carries on with the next row.
                ErrorException = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If ErrorException.Count > 0 Then eRscMaster.Add(ErrorException.Text)
            End Using
        Next

        Dim sDeleteSql As New System.Text.StringBuilder
        ' Loads every terminal currently held locally, so each one can be checked against the
        ' downloaded rows.
        Dim oCmdTerm As New SmartSQLClientCommand("SELECT AcTerminalID FROM AcLalamoveAPISetting")
        Dim oDsTerm As DataTable = oCmdTerm.ExecuteDataTable(eRscMaster)
        ' Pruning runs only when no error was recorded so far. Otherwise a failed store query
        ' would leave oDs with no rows, and every local terminal would look removed.
        If eRscMaster.Count = 0 Then
            For Each rowTerm As DataRow In oDsTerm.Rows
                ' Builds a filter expression for DataTable.Select. The check runs in memory
                ' against the downloaded rows, with no trip to the server.
                Dim oCheckCmd As New SmartCommand("AcTerminalID = @AcTerminalID#s")
                oCheckCmd.SetParameter("AcTerminalID", rowTerm("AcTerminalID").ToString)
                Dim oCheckRows As DataRow() = oDs.Select(oCheckCmd.GenerateScript(False))
                ' Example: the local table holds T1, T2 and T3, and the download returned T1 and
                ' T3. Only T2 gets a DELETE statement.
                If oCheckRows.Length = 0 Then
                    Dim oDeleteCmd As New SmartCommand("DELETE FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID#s")
                    oDeleteCmd.SetParameter("AcTerminalID", rowTerm("AcTerminalID").ToString)
                    ' The DELETE statements are added to one script so that all stale terminals
                    ' are removed in a single call.
                    sDeleteSql.AppendLine(oDeleteCmd.GenerateScript(oDeleteCmd.SQL, False))
                End If
            Next
            ' Skips the server call when every local terminal is still present in the download.
            If sDeleteSql.ToString() <> String.Empty Then
                Dim ErrorDeleteException As New SmartAccErrMsgList
                ErrorDeleteException = SmartSQLClient.Instance().ExecuteNonQueryAsync(sDeleteSql.ToString()).Result
                If ErrorDeleteException.Count > 0 Then eRscMaster.Add(ErrorDeleteException.Text)
            End If
        End If

        ' The end entry includes the text of every error gathered in this run, including errors
        ' the caller had already put into eRscMaster.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Lalamove Setting Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Lalamove Setting Download", SyncProcessBatchID), "", "")
        End If
    End Sub
#End Region


#Region "SyncLalamove_V2"
    ''' <summary>
    ''' Follows the same steps as SyncLalamove_V1, and also copies TradeName into
    ''' AcLalamoveAPISetting on both insert and update.
    ''' </summary>
    Public Sub SyncLalamove_V2(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Lalamove Setting Download", SyncProcessBatchID), "", "")

        Dim oCmd As SmartCommand = Nothing
        Dim oDs As DataTable = Nothing
        Dim ErrorException As SmartAccErrMsgList = Nothing

        oCmd = New SmartCommand("SELECT AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey, TradeName FROM AcLalamoveStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        oCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload())
        ' As in V1, a failed query is recorded in eRscMaster, and that record later blocks the
        ' delete step.
        oDs = oCmd.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, oDs.Rows.Count)

        For Each row As DataRow In oDs.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the form repaint the progress bar between rows.
            System.Windows.Forms.Application.DoEvents()

            Dim sql As New System.Text.StringBuilder
            sql.AppendLine("IF NOT EXISTS(SELECT 1 FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID)")
            sql.AppendLine("BEGIN")
            ' The insert column list adds TradeName, so the local table must have that column on
            ' POS versions that take this path.
            sql.AppendLine("    INSERT INTO AcLalamoveAPISetting (AcLalamoveStoreID, AcTerminalID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey, TradeName)")
            sql.AppendLine("    VALUES (@AcLalamoveStoreID, @AcTerminalID, @POSAddress, @POSLongitude, @POSLatitude, @AcStockIDShipping, @AcStockUOMIDShipping, @LalamoveApiKey, @LalamoveSecret, @ApiVersion, @ApiBaseUrl, @UN_Locode, @GoogleMapApiKey, @IsEnableGoogleMapApiKey, @TradeName)")
            sql.AppendLine("END")
            sql.AppendLine("ELSE ")
            sql.AppendLine("BEGIN")
            sql.AppendLine("    UPDATE AcLalamoveAPISetting SET AcLalamoveStoreID=@AcLalamoveStoreID, AcTerminalID=@AcTerminalID, POSAddress=@POSAddress, POSLongitude=@POSLongitude, POSLatitude=@POSLatitude, AcStockIDShipping=@AcStockIDShipping, AcStockUOMIDShipping=@AcStockUOMIDShipping, LalamoveApiKey=@LalamoveApiKey, LalamoveSecret=@LalamoveSecret, ApiVersion=@ApiVersion, ApiBaseUrl=@ApiBaseUrl, UN_Locode=@UN_Locode, GoogleMapApiKey=@GoogleMapApiKey, IsEnableGoogleMapApiKey=@IsEnableGoogleMapApiKey, TradeName=@TradeName WHERE AcTerminalID=@AcTerminalID ")
            sql.AppendLine("END")

            Dim sqlCmd As New SqlCommand
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.CommandText = sql.ToString()
            ' Each upsert may run up to 120 seconds.
            sqlCmd.CommandTimeout = 120
            Using cmd As SqlCommand = sqlCmd
                ' Text values fall back to "" on DBNull, and a missing coordinate is passed as NULL
                ' as in V1.
                cmd.Parameters.Add("@AcLalamoveStoreID", SqlDbType.NVarChar).Value = row("AcLalamoveStoreID").ToString
                cmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = row("AcTerminalID").ToString
                cmd.Parameters.Add("@POSAddress", SqlDbType.NVarChar).Value = row("POSAddress").ToString
                cmd.Parameters.Add("@POSLongitude", SqlDbType.Decimal).Value = If(IsDBNull(row("POSLongitude")), CObj(DBNull.Value), Convert.ToDecimal(row("POSLongitude")))
                cmd.Parameters.Add("@POSLatitude", SqlDbType.Decimal).Value = If(IsDBNull(row("POSLatitude")), CObj(DBNull.Value), Convert.ToDecimal(row("POSLatitude")))
                cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = row("AcStockIDShipping").ToString
                cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = row("AcStockUOMIDShipping").ToString
                cmd.Parameters.Add("@LalamoveApiKey", SqlDbType.NVarChar).Value = row("LalamoveApiKey").ToString
                cmd.Parameters.Add("@LalamoveSecret", SqlDbType.NVarChar).Value = row("LalamoveSecret").ToString
                cmd.Parameters.Add("@ApiVersion", SqlDbType.NVarChar).Value = row("ApiVersion").ToString
                cmd.Parameters.Add("@ApiBaseUrl", SqlDbType.NVarChar).Value = row("ApiBaseUrl").ToString
                cmd.Parameters.Add("@UN_Locode", SqlDbType.NVarChar).Value = row("UN_Locode").ToString
                cmd.Parameters.Add("@GoogleMapApiKey", SqlDbType.NVarChar).Value = row("GoogleMapApiKey").ToString
                cmd.Parameters.Add("@IsEnableGoogleMapApiKey", SqlDbType.NVarChar).Value = row("IsEnableGoogleMapApiKey").ToString
                ' A NULL TradeName is stored as "", the same as the other text values.
                cmd.Parameters.Add("@TradeName", SqlDbType.NVarChar).Value = row("TradeName").ToString

                ErrorException = New SmartAccErrMsgList
                ' Blocks until the upsert finishes. A failure is appended to eRscMaster and the
                ' next row is still processed.
                ErrorException = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If ErrorException.Count > 0 Then eRscMaster.Add(ErrorException.Text)
            End Using
        Next

        Dim sDeleteSql As New System.Text.StringBuilder
        Dim oCmdTerm As New SmartSQLClientCommand("SELECT AcTerminalID FROM AcLalamoveAPISetting")
        Dim oDsTerm As DataTable = oCmdTerm.ExecuteDataTable(eRscMaster)
        ' Any earlier error in this run prevents stale terminals from being deleted.
        If eRscMaster.Count = 0 Then
            For Each rowTerm As DataRow In oDsTerm.Rows
                Dim oCheckCmd As New SmartCommand("AcTerminalID = @AcTerminalID#s")
                oCheckCmd.SetParameter("AcTerminalID", rowTerm("AcTerminalID").ToString)
                ' A local terminal with no matching downloaded row is queued for deletion.
                Dim oCheckRows As DataRow() = oDs.Select(oCheckCmd.GenerateScript(False))
                If oCheckRows.Length = 0 Then
                    Dim oDeleteCmd As New SmartCommand("DELETE FROM AcLalamoveAPISetting WHERE AcTerminalID = @AcTerminalID#s")
                    oDeleteCmd.SetParameter("AcTerminalID", rowTerm("AcTerminalID").ToString)
                    ' Adds one DELETE per stale terminal to a script that is sent once below.
                    sDeleteSql.AppendLine(oDeleteCmd.GenerateScript(oDeleteCmd.SQL, False))
                End If
            Next
            If sDeleteSql.ToString() <> String.Empty Then
                Dim ErrorDeleteException As New SmartAccErrMsgList
                ' The whole delete batch runs in one call, and its errors join eRscMaster.
                ErrorDeleteException = SmartSQLClient.Instance().ExecuteNonQueryAsync(sDeleteSql.ToString()).Result
                If ErrorDeleteException.Count > 0 Then eRscMaster.Add(ErrorDeleteException.Text)
            End If
        End If

        ' The log's end entry carries the accumulated error text when any error occurred.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Lalamove Setting Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Lalamove Setting Download", SyncProcessBatchID), "", "")
        End If
    End Sub
#End Region

End Class
