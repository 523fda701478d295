' Uploads time-attendance swipes to the server one row at a time, and marks a row as synced once
' its upload succeeded and the swipe is complete. Company and location come from the POS counter
' upload settings, and each row's Swap* columns are mapped onto the server's Swipe* parameters.
' Each upload is rendered to a script by GenerateScript and run as a separate SmartCommand. The
' error count before and after that call decides whether the sync mark is written through
' SmartSQLClient.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartErrorLib
Public Class SyncTimeAttendance : Inherits SmartSync
	Sub New(ByVal DownloadAll As Boolean)
		IsFreshDownloadAll = DownloadAll
	End Sub
#Region "Time Attendance"
	Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
		SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Time Attendance Upload", SyncProcessBatchID), "", "")
		Dim pAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload
		Dim pAcCompanyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
		' Rows are read through SmartSQLClientCommand, which is a different client from the
		' SmartCommand used for the upload.
		Dim CmdFromLocal As New SmartSQLClientCommand("Exec pfSyncAcTimeAttendSelect")
		dtServerData = CmdFromLocal.ExecuteDataTable(eRscMaster)

		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

		For Each dr1 As DataRow In dtServerData.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim SqlRowIns As New System.Text.StringBuilder

			Dim comITem As New SmartCommand("Exec pfSyncAcTimeAttendAddNewUpdateExists @AcCompanyID#s, @AcLocationID#s, @AcPersonalID#s, @SwipeDateTime#t, @SwipeDate#d, @SwipeTimeIn#t, @SwipeTimeOut#t, @SwipeType#s, @LastSwipeDate#t, @ForceOutBy#s, @ForceOutDate#d, @IsForceOut#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
			With comITem
				.SetParameter("AcCompanyID", pAcCompanyID)
				.SetParameter("AcLocationID", pAcLocationID)
				.SetParameter("AcPersonalID", dr1("Code").ToString)
				.SetParameter("SwipeDateTime", dr1("SwapDate").ToString)
				' SwipeDate keeps only the date part of SwapDate, with the time of day set to
				' midnight. SwipeDateTime keeps the full value as text.
				.SetParameter("SwipeDate", Convert.ToDateTime(dr1("SwapDate")).Date)
				.SetParameter("SwipeTimeIn", dr1("SwapTimeIn").ToString)
				.SetParameter("SwipeTimeOut", dr1("SwapTimeOut").ToString)
				.SetParameter("SwipeType", dr1("SwapType").ToString)
				.SetParameter("LastSwipeDate", dr1("LastSwapDate").ToString)
				.SetParameter("ForceOutBy", dr1("ForceOutBy").ToString)
				.SetParameter("ForceOutDate", dr1("ForceOutDate").ToString)
				.SetParameter("IsForceOut", dr1("IsForceOut").ToString)
				.SetParameter("CreateBy", dr1("CreateBy").ToString)
				.SetParameter("CreateDate", dr1("CreateDate").ToString)
				.SetParameter("EditBy", dr1("EditBy").ToString)
				.SetParameter("EditDate", dr1("EditDate").ToString)
				' Stamp is always sent as 0, not taken from the row.
				.SetParameter("Stamp", 0)
			End With
			' The parameters are baked into SQL text, and that text is executed by a new command
			' below.
			SqlRowIns.AppendLine(comITem.GenerateScript(comITem.SQL, False))
			Dim TempError As New SmartAccErrMsgList
			Try
				Dim comItems As New SmartCommand(SqlRowIns.ToString)
				Dim errCountBefore As Integer = eRscMaster.Count
				comItems.ExecuteNonQueryCommand(eRscMaster)
				' The row is marked as synced only when its own upload added no error to the
				' shared error list. Errors from earlier rows do not block it.
				If eRscMaster.Count = errCountBefore Then
					' Example: time-in set, time-out empty and IsForceOut "N" leaves the row
					' unmarked. The same row with IsForceOut "Y" is marked. A row with both times
					' set is marked whatever IsForceOut holds.
					If (dr1("SwapTimeIn").ToString <> String.Empty And dr1("SwapTimeOut").ToString <> String.Empty) Or dr1("IsForceOut").ToString = "Y" Then
						Dim sqlCmd As New System.Data.SqlClient.SqlCommand
						sqlCmd.CommandType = CommandType.StoredProcedure
						sqlCmd.CommandText = "pfSyncAcTimeAttendUpdateSync"
						Using sqlCmd
							sqlCmd.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr1("Code")
							sqlCmd.Parameters.Add("@SwapDate", SqlDbType.DateTime).Value = dr1("SwapDate")
							TempError = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
							If TempError.Count > 0 Then
								eRscMaster.Add(TempError.Text)
							End If
						End Using
					End If
				End If
			Catch ex As Exception
				' An exception during the upload or the sync mark is recorded, and the loop
				' continues with the next row.
				TempError.Add(ex.ToString)
				eRscMaster.Add(TempError.Text)
			End Try
		Next
		' The end log lists every error text gathered across all rows.
		If eRscMaster.Count > 0 Then
			SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Time Attendance Upload", SyncProcessBatchID), "", "")
		Else
			SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Time Attendance Upload", SyncProcessBatchID), "", "")
		End If
	End Sub
#End Region
End Class
