' Pulls news-ticker settings and news items from the server into the local POS database for the
' location that GetPOSCounterDownload returns. SynchronizeData first reads the server's news
' settings and upserts each row locally through pfSyncAcDRATAZONewsSettingAddNewUpdateExists. It
' then reads the server's news rows, empties the local AcDRATAZONews table and inserts every row
' again through pfSyncAcDRATAZONewsInsert. Both passes share the inherited dtServerData table and
' the caller's eRscMaster error list. The truncate runs only if no error has been collected by
' then, so a failed settings pass or news select leaves the old local news in place.
Imports System.Data.SqlClient
Imports RemObjects.SDK
Imports Atp.Ftp
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class SyncDRATAZONews
    Inherits SmartSync
    ''' <summary>
    ''' The flag is kept in the inherited IsFreshDownloadAll field, and nothing in this class reads
    ''' it.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' eRscMaster is ByRef because the truncate step replaces the caller's list with the one it
    ''' returns, so callers must read errors from the same variable after the call.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS News Download ({SyncProcessBatchID})", "", "")
        Dim DataCmd As New SmartCommand("Exec pfSyncAcDRATAZONewsSettingSelect @AcLocationID#s")
        DataCmd.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        dtServerData = DataCmd.ExecuteDataTable(eRscMaster)
        ' The bar is sized to the number of setting rows and each row moves it on by one. DoEvents
        ' keeps the form responsive while the loop runs on this thread.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        ' create newly master from server if not exist at local card machine insert into AcDRATAZONewsSetting
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim DRATAZONewsCom As New SqlCommand
            DRATAZONewsCom.CommandType = CommandType.StoredProcedure
            DRATAZONewsCom.CommandText = "pfSyncAcDRATAZONewsSettingAddNewUpdateExists"
            ' The Using block disposes each per-row command once its call is done.
            Using DRATAZONewsCom
                DRATAZONewsCom.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID")
                DRATAZONewsCom.Parameters.Add("@EnableNews", SqlDbType.NVarChar).Value = dr("EnableNews")
                DRATAZONewsCom.Parameters.Add("@NewsScrollSpeed", SqlDbType.Int).Value = dr("NewsScrollSpeed")
                DRATAZONewsCom.Parameters.Add("@NewsRefreshRate", SqlDbType.Int).Value = dr("NewsRefreshRate")
                DRATAZONewsCom.Parameters.Add("@NewsSeparator", SqlDbType.NVarChar).Value = dr("NewsSeparator")
                DRATAZONewsCom.Parameters.Add("@AcStockBrandID", SqlDbType.NVarChar).Value = dr("AcStockBrandID")
                DRATAZONewsCom.Parameters.Add("@AcStockColorID", SqlDbType.NVarChar).Value = dr("AcStockColorID")
                DRATAZONewsCom.Parameters.Add("@AcStockGroupID", SqlDbType.NVarChar).Value = dr("AcStockGroupID")
                DRATAZONewsCom.Parameters.Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = dr("AcStockCategoryID")
                DRATAZONewsCom.Parameters.Add("@AcStockSizeID", SqlDbType.NVarChar).Value = dr("AcStockSizeID")
                DRATAZONewsCom.Parameters.Add("@AcStockUDGroup1ID", SqlDbType.NVarChar).Value = dr("AcStockUDGroup1ID")
                DRATAZONewsCom.Parameters.Add("@AcStockUDGroup2ID", SqlDbType.NVarChar).Value = dr("AcStockUDGroup2ID")
                DRATAZONewsCom.Parameters.Add("@AcStockUDGroup3ID", SqlDbType.NVarChar).Value = dr("AcStockUDGroup3ID")
                DRATAZONewsCom.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = dr("AcStockUOMID")
                DRATAZONewsCom.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr("AcLocationID")
                DRATAZONewsCom.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                DRATAZONewsCom.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                DRATAZONewsCom.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                DRATAZONewsCom.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                DRATAZONewsCom.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")
                Dim erMsg As New SmartAccErrMsgList
                ' Reading Result blocks until the stored procedure finishes, so rows are written
                ' one at a time in the order the server returned them. A failed row only adds its
                ' text to eRscMaster, and the loop goes on to the next row.
                erMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(DRATAZONewsCom).Result
                If erMsg.Count > 0 Then eRscMaster.Add(erMsg.Text)
            End Using
        Next
        ' The same command object is reused with new SQL, so the parameter is set again before the
        ' second select. From here dtServerData holds news rows, and the setting rows are gone.
        DataCmd.SQL = "Exec pfSyncAcDRATAZONewsSelect @AcLocationID#s"
        DataCmd.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        dtServerData = DataCmd.ExecuteDataTable(eRscMaster)
        ' Any error collected so far, from the settings loop or from this select, skips the
        ' truncate, so the existing local news is kept rather than wiped. When the truncate does
        ' run, its returned list replaces eRscMaster, which was empty at that point.
        If eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcDRATAZONews").Result
        End If
        ' Logging the errors and leaving here means the insert loop never runs against a table
        ' that was not emptied.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"POS News Download ({SyncProcessBatchID})", "", "")
            Exit Sub
        End If
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        ' Each server news row is inserted into the emptied table. With zero rows the table stays
        ' empty and the method logs a normal end.
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim DRATAZONewsCom As New SqlCommand
            DRATAZONewsCom.CommandType = CommandType.StoredProcedure
            DRATAZONewsCom.CommandText = "pfSyncAcDRATAZONewsInsert"
            Using DRATAZONewsCom
                DRATAZONewsCom.Parameters.Add("@AcDRATAZONewsID", SqlDbType.NVarChar).Value = dr("AcDRATAZONewsID")
                DRATAZONewsCom.Parameters.Add("@AcDRATAZONewsDate", SqlDbType.DateTime).Value = dr("AcDRATAZONewsDate")
                DRATAZONewsCom.Parameters.Add("@AcDRATAZONewsExpiryDate", SqlDbType.DateTime).Value = dr("AcDRATAZONewsExpiryDate")
                DRATAZONewsCom.Parameters.Add("@AcDRATAZONewsText", SqlDbType.NVarChar).Value = dr("AcDRATAZONewsText")
                DRATAZONewsCom.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID")
                DRATAZONewsCom.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr("AcLocationID")
                DRATAZONewsCom.Parameters.Add("@IsAllLocation", SqlDbType.NVarChar).Value = dr("IsAllLocation")
                DRATAZONewsCom.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                DRATAZONewsCom.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                DRATAZONewsCom.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                DRATAZONewsCom.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                DRATAZONewsCom.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")
                Dim erMsg As New SmartAccErrMsgList
                erMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(DRATAZONewsCom).Result
                If erMsg.Count > 0 Then eRscMaster.Add(erMsg.Text)
            End Using
        Next
        ' Insert errors do not undo the truncate, so after a partial failure the local table holds
        ' only the rows that were inserted.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"POS News Download ({SyncProcessBatchID})", "", "")
            Exit Sub
        End If
        SmartFileLogger.Instance.WriteToLog("End", $"POS News Download ({SyncProcessBatchID})", "", "")
    End Sub
End Class
