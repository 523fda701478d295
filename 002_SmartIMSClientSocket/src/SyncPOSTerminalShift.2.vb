' Uploads POS terminal shift history rows that are still marked IsSync = 'N', one at a time in
' ShiftNo order, and marks each uploaded row 'Y'. SynchronizeData reads the pending rows through
' SmartSQLClientCommand, sends each one to the stored procedure
' pfSyncAcPOSSysTerminalCounterShiftHistAddNewUpdateExists as a SmartCommand script, and then sets
' the flag through SmartSQLClient. All errors collect in the caller's eRscMaster list. That list
' also decides whether rows are uploaded and flagged, and the method logs start and end lines
' tagged with SyncProcessBatchID.
Imports System.Data.SqlClient
Imports System.Text
Imports SmartAccLibrary
Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.ORM
Imports DevExpress.XtraEditors

Public Class SyncPOSTerminalShift
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll only sets the inherited IsFreshDownloadAll flag; SynchronizeData in this class
    ''' does not read it.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.New()
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Terminal Shift Upload", Me.SyncProcessBatchID), String.Empty, String.Empty)

        'Get PosCounterUpload
        Dim strPosCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        'Update Data To Cloud
        Dim sqlComm As New SmartSQLClientCommand("SELECT * FROM SysTerminalCounterShiftHist WHERE IsSync = 'N' ORDER BY ShiftNo ")
        Dim dtMaster As DataTable = sqlComm.ExecuteDataTable(eRscMaster)
        ' The loop runs only when eRscMaster is empty after the read, so an error passed in by the
        ' caller from an earlier step also skips the whole upload.
        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar counts rows: with 5 pending rows the maximum is 5 and each pass moves it up
            ' by one, while DoEvents lets the form repaint between the blocking calls.
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)

            For Each drMaster As DataRow In dtMaster.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim strBuilder As New StringBuilder

                Dim sqComm As New SmartCommand("Exec pfSyncAcPOSSysTerminalCounterShiftHistAddNewUpdateExists @ShiftNo#s, @AcTerminalID#s, @AcLocationID#s, @ShiftStatus#s, @ShiftOpenBy#s, @ShiftOpenTime#t, @ShiftCloseBy#s, @ShiftCloseTime#t, @ShiftOpenAmount#n ")
                With sqComm
                    .SetParameter("ShiftNo", drMaster("ShiftNo").ToString)
                    .SetParameter("AcTerminalID", drMaster("Terminal").ToString)
                    .SetParameter("AcLocationID", strPosCounterUpload)
                    .SetParameter("ShiftStatus", drMaster("sShiftStatus").ToString)
                    .SetParameter("ShiftOpenBy", drMaster("ShiftOpenBy").ToString)

                    ' Missing times and amounts are sent as fixed values rather than null: a shift
                    ' with no close time goes out as 1899-01-01, and a missing opening amount goes
                    ' out as 0.
                    If IsDBNull(drMaster("ShiftOpenTime")) = False Then
                        .SetParameter("ShiftOpenTime", Convert.ToDateTime(drMaster("ShiftOpenTime")))
                    Else
                        .SetParameter("ShiftOpenTime", "1899-01-01")
                    End If

                    .SetParameter("ShiftCloseBy", drMaster("ShiftCloseBy").ToString)

                    If IsDBNull(drMaster("ShiftCloseTime")) = False Then
                        .SetParameter("ShiftCloseTime", Convert.ToDateTime(drMaster("ShiftCloseTime")))
                    Else
                        .SetParameter("ShiftCloseTime", "1899-01-01")
                    End If

                    If IsDBNull(drMaster("ShiftOpenAmount")) = False Then
                        .SetParameter("ShiftOpenAmount", Convert.ToDecimal(drMaster("ShiftOpenAmount")))
                    Else
                        .SetParameter("ShiftOpenAmount", 0)
                    End If

                    ' The builder is created fresh for each row, so the script run below holds
                    ' only this row's procedure call.
                    strBuilder.AppendLine(sqComm.GenerateScript)

                    Dim eRscAdd As New SmartAccErrMsgList
                    Try
                        Dim sqlCommAdd As New SmartCommand(strBuilder.ToString)
                        ' Counting errors before and after the call makes the check per row: if
                        ' the list held 2 errors and the call adds one, 3 differs from 2, so the
                        ' flag stays 'N' and the row is selected again on the next run.
                        Dim vErrCountBefore As Integer = eRscMaster.Count
                        sqlCommAdd.ExecuteNonQueryCommand(eRscMaster)
                        ' A row is flagged 'Y' only when its own upload added no errors to
                        ' eRscMaster.
                        If eRscMaster.Count = vErrCountBefore Then
                            'Update Sync = Y
                            Using sqlComm1 As New SqlCommand()
                                sqlComm1.CommandType = CommandType.Text
                                sqlComm1.CommandText = "UPDATE SysTerminalCounterShiftHist SET IsSync = 'Y' WHERE ShiftNo = @ShiftNo"
                                sqlComm1.Parameters.Add("@ShiftNo", SqlDbType.NVarChar).Value = drMaster("ShiftNo")
                                ' Result blocks until the flag update finishes, so each row is
                                ' flagged before the next row is sent.
                                eRscAdd = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlComm1).Result
                                If eRscAdd.Count > 0 Then eRscMaster.Add(eRscAdd.Text)
                            End Using
                        End If
                    Catch ex As Exception
                        ' An exception is recorded and the loop moves on to the next row, and this
                        ' row keeps its 'N' flag.
                        eRscAdd.Add(ex.ToString)
                        eRscMaster.Add(eRscAdd.Text)
                    End Try
                End With
            Next
        End If

        ' The end entry carries the full error text, including any errors that were already in
        ' eRscMaster when the method was called.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Terminal Shift Upload", Me.SyncProcessBatchID), String.Empty, String.Empty)
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Terminal Shift Upload", Me.SyncProcessBatchID), String.Empty, String.Empty)
        End If
    End Sub
End Class
