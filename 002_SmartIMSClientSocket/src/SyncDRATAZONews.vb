' Downloads the news-ticker settings and the news rows for the POS download counter's location
' from the server, and writes them into the local database. Each settings row is upserted by a
' stored procedure. The news rows replace the local AcDRATAZONews table after it is truncated.
' Both phases share dtServerData, the progress bar and the caller's error list, and the news phase
' checks that list before clearing the table, so the settings step must run first. The start and
' end of the run are written to the file log under the batch ID.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartErrorLib
Public Class SyncDRATAZONews : Inherits SmartSync
	''' <summary>
	''' Stores the download-all flag in the inherited IsFreshDownloadAll.
	''' </summary>
	Sub New(ByVal DownloadAll As Boolean)
		IsFreshDownloadAll = DownloadAll
	End Sub
#Region "POS News Download"
	''' <summary>
	''' Runs both phases in order and appends every failure as text to eRscMaster. The list is
	''' passed ByRef because the truncate step replaces the caller's list with its own result.
	''' </summary>
	Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
		SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS News Download", SyncProcessBatchID), "", "")
		' The server select is filtered by the location from GetPOSCounterDownload. The same
		' command object is reused below for the news select, with its SQL changed.
		Dim CmdFromServer As New SmartCommand("Exec pfSyncAcDRATAZONewsSettingSelect @AcLocationID#s")
		CmdFromServer.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
		dtServerData = CmdFromServer.ExecuteDataTable(eRscMaster)

		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		' The maximum equals the row count, so each row moves the bar by exactly one step, e.g. 5
		' rows end at position 5.
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

		For Each dr1 As DataRow In dtServerData.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			' Lets the UI repaint the bar between rows, because each row's write is waited on
			' synchronously.
			Application.DoEvents()
			Dim sqlCmd As New System.Data.SqlClient.SqlCommand
			sqlCmd.CommandType = CommandType.StoredProcedure
			sqlCmd.CommandText = "pfSyncAcDRATAZONewsSettingAddNewUpdateExists"
			' Each row gets its own command and parameter set, and Using disposes it once that row
			' is written.
			Using sqlCmd
				sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr1("AcCompanyID")
				sqlCmd.Parameters.Add("@EnableNews", SqlDbType.NVarChar).Value = dr1("EnableNews")
				sqlCmd.Parameters.Add("@NewsScrollSpeed", SqlDbType.Int).Value = dr1("NewsScrollSpeed")
				sqlCmd.Parameters.Add("@NewsRefreshRate", SqlDbType.Int).Value = dr1("NewsRefreshRate")
				sqlCmd.Parameters.Add("@NewsSeparator", SqlDbType.NVarChar).Value = dr1("NewsSeparator")
				sqlCmd.Parameters.Add("@AcStockBrandID", SqlDbType.NVarChar).Value = dr1("AcStockBrandID")
				sqlCmd.Parameters.Add("@AcStockColorID", SqlDbType.NVarChar).Value = dr1("AcStockColorID")
				sqlCmd.Parameters.Add("@AcStockGroupID", SqlDbType.NVarChar).Value = dr1("AcStockGroupID")
				sqlCmd.Parameters.Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = dr1("AcStockCategoryID")
				sqlCmd.Parameters.Add("@AcStockSizeID", SqlDbType.NVarChar).Value = dr1("AcStockSizeID")
				sqlCmd.Parameters.Add("@AcStockUDGroup1ID", SqlDbType.NVarChar).Value = dr1("AcStockUDGroup1ID")
				sqlCmd.Parameters.Add("@AcStockUDGroup2ID", SqlDbType.NVarChar).Value = dr1("AcStockUDGroup2ID")
				sqlCmd.Parameters.Add("@AcStockUDGroup3ID", SqlDbType.NVarChar).Value = dr1("AcStockUDGroup3ID")
				sqlCmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = dr1("AcStockUOMID")
				sqlCmd.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr1("AcLocationID")
				sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr1("CreateBy")
				sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr1("CreateDate")
				sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr1("EditBy")
				sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr1("EditDate")
				sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr1("Stamp")
				Dim TempError As New SmartAccErrMsgList
				' Result blocks until the write finishes, so rows are written one at a time and in
				' server order. A failing row only adds its text to the shared list, and the loop
				' goes on with the next row.
				TempError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
				If TempError.Count > 0 Then
					eRscMaster.Add(TempError.Text)
				End If
			End Using
		Next

		CmdFromServer.SQL = "Exec pfSyncAcDRATAZONewsSelect @AcLocationID#s"
		CmdFromServer.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
		dtServerData = CmdFromServer.ExecuteDataTable(eRscMaster)
		' Local news is cleared only when nothing has failed so far, including the settings step.
		' Otherwise the existing rows are kept and the inserts below are skipped.
		Dim NewsCleared As Boolean = False
		If eRscMaster.Count = 0 Then
			' Replacing the caller's list here loses nothing, since it had to be empty to reach
			' this line.
			eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcDRATAZONews").Result
			NewsCleared = (eRscMaster.Count = 0)
		End If
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		' The bar is reset to the news count even when clearing was skipped, and in that case it
		' stays at zero.
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
		If NewsCleared Then
		For Each dr1 As DataRow In dtServerData.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()
			Dim sqlCmd As New System.Data.SqlClient.SqlCommand
			sqlCmd.CommandType = CommandType.StoredProcedure
			sqlCmd.CommandText = "pfSyncAcDRATAZONewsInsert"
			Using sqlCmd
				sqlCmd.Parameters.Add("@AcDRATAZONewsID", SqlDbType.NVarChar).Value = dr1("AcDRATAZONewsID")
				sqlCmd.Parameters.Add("@AcDRATAZONewsDate", SqlDbType.DateTime).Value = dr1("AcDRATAZONewsDate")
				sqlCmd.Parameters.Add("@AcDRATAZONewsExpiryDate", SqlDbType.DateTime).Value = dr1("AcDRATAZONewsExpiryDate")
				sqlCmd.Parameters.Add("@AcDRATAZONewsText", SqlDbType.NVarChar).Value = dr1("AcDRATAZONewsText")
				sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr1("AcCompanyID")
				sqlCmd.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr1("AcLocationID")
				sqlCmd.Parameters.Add("@IsAllLocation", SqlDbType.NVarChar).Value = dr1("IsAllLocation")
				sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr1("CreateBy")
				sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr1("CreateDate")
				sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr1("EditBy")
				sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr1("EditDate")
				sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr1("Stamp")
				Dim er As New SmartAccErrMsgList
				' Insert errors are collected in the same way as in the settings loop and do not
				' stop the remaining inserts.
				er = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
				If er.Count > 0 Then
					eRscMaster.Add(er.Text)
				End If
			End Using
		Next
		End If
		' The end entry carries all accumulated error text, from both phases and the truncate.
		If eRscMaster.Count > 0 Then
			SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS News Download", SyncProcessBatchID), "", "")
		Else
			SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS News Download", SyncProcessBatchID), "", "")
		End If
	End Sub
#End Region

End Class
