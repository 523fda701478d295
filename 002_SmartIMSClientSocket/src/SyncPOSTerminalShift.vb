''' <summary>
''' Uploads locally recorded terminal shifts that have not been synced yet, then flags them as
''' synced locally. SynchronizeData reads SysTerminalCounterShiftHist rows with IsSync N in ShiftNo
''' order and turns each into a script for the server's add-or-update procedure. It runs that
''' script, and only when the run adds no error does it set the row's IsSync to Y. Failures stay in
''' eRscMaster and leave the row unflagged. The progress bar advances once per local row.
''' </summary>
Public Class SyncPOSTerminalShift : Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", "POS Terminal Shift Upload" & " (" & SyncProcessBatchID & ")", "", "")
        Dim strAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Only rows still flagged N are picked up, so a shift already flagged after a successful
        ' upload is not sent again.
        Dim mCommLocalData As New SmartSQLClientCommand("SELECT * FROM SysTerminalCounterShiftHist WHERE IsSync = 'N' ORDER BY ShiftNo ")
        Dim dtLocalData As DataTable = mCommLocalData.ExecuteDataTable(eRscMaster)
        ' A failed local read, or any error the caller passed in, skips the upload entirely.
        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLocalData.Rows.Count)
            For Each drLocalData As DataRow In dtLocalData.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()
                ' mCommand is created fresh for each row, so each script holds a single shift's
                ' call.
                Dim mCommand As New System.Text.StringBuilder
                Dim mCommMaster As New SmartCommand("Exec pfSyncAcPOSSysTerminalCounterShiftHistAddNewUpdateExists @ShiftNo#s, @AcTerminalID#s, @AcLocationID#s, @ShiftStatus#s, @ShiftOpenBy#s, @ShiftOpenTime#t, @ShiftCloseBy#s, @ShiftCloseTime#t, @ShiftOpenAmount#n ")
                With mCommMaster
                    .SetParameter("ShiftNo", drLocalData("ShiftNo").ToString())
                    .SetParameter("AcTerminalID", drLocalData("Terminal").ToString())
                    ' Every shift is sent with the current counter's location rather than a value
                    ' stored on the row.
                    .SetParameter("AcLocationID", strAcLocationID)
                    .SetParameter("ShiftStatus", drLocalData("sShiftStatus").ToString())
                    .SetParameter("ShiftOpenBy", drLocalData("ShiftOpenBy").ToString())
                    ' Null times are sent as the fixed date 1899-01-01 rather than as null.
                    If (Not IsDBNull(drLocalData("ShiftOpenTime"))) Then
                        .SetParameter("ShiftOpenTime", Convert.ToDateTime(drLocalData("ShiftOpenTime")))
                    Else
                        .SetParameter("ShiftOpenTime", "1899-01-01")
                    End If
                    .SetParameter("ShiftCloseBy", drLocalData("ShiftCloseBy").ToString())
                    If (Not IsDBNull(drLocalData("ShiftCloseTime"))) Then
                        .SetParameter("ShiftCloseTime", Convert.ToDateTime(drLocalData("ShiftCloseTime")))
                    Else
                        .SetParameter("ShiftCloseTime", "1899-01-01")
                    End If
                    If Not IsDBNull(drLocalData("ShiftOpenAmount")) Then
                        ' The decimal amount is passed on as a Double, and a null amount is sent
                        ' as 0.
                        .SetParameter("ShiftOpenAmount", Convert.ToDouble(Convert.ToDecimal(drLocalData("ShiftOpenAmount"))))
                    Else
                        .SetParameter("ShiftOpenAmount", 0)
                    End If

                    ' The parameterized call is rendered as script text and executed through a
                    ' second SmartCommand.
                    mCommand.AppendLine(mCommMaster.GenerateScript(False))
                    Dim eCode As New SmartAccErrMsgList
                    Try
                        Dim mcommExecOrder As SmartCommand = New SmartCommand(mCommand.ToString)
                        ' ExecuteNonQueryCommand reports failure by adding to eRscMaster, so
                        ' comparing the counts before and after shows whether this row failed even
                        ' when earlier rows already logged errors. For example, 2 errors before
                        ' and 2 after means success, while 3 after leaves IsSync at N.
                        Dim vErrCountBefore As Integer = eRscMaster.Count
                        mcommExecOrder.ExecuteNonQueryCommand(eRscMaster)
                        If eRscMaster.Count = vErrCountBefore Then
                            Dim sSQLCmd As New SqlClient.SqlCommand()
                            sSQLCmd.CommandType = CommandType.Text
                            sSQLCmd.CommandText = "UPDATE SysTerminalCounterShiftHist SET IsSync = 'Y' WHERE ShiftNo = @ShiftNo"
                            Using sSQLCmd
                                With sSQLCmd
                                    ' The raw ShiftNo value is bound, so the update targets the
                                    ' key of the row just uploaded.
                                    .Parameters.Add("@ShiftNo", SqlDbType.NVarChar).Value = drLocalData("ShiftNo")
                                    eCode = SmartSQLClient.Instance.ExecuteNonQueryAsync(sSQLCmd).Result
                                End With
                                If eCode.Count > 0 Then eRscMaster.Add(eCode.Text)
                            End Using
                        End If
                    Catch ex As Exception
                        ' An exception from running either command is recorded with its full
                        ' ToString text, and the loop moves on to the next shift.
                        eCode.Add(ex.ToString)
                        eRscMaster.Add(eCode.Text)
                    End Try
                End With
            Next
        End If
        ' The closing log line includes all collected error text, including any the caller passed
        ' in.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" & vbCrLf & eRscMaster.Text, "POS Terminal Shift Upload" & " (" & SyncProcessBatchID & ")", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", "POS Terminal Shift Upload" & " (" & SyncProcessBatchID & ")", "", "")
        End If
    End Sub
End Class
