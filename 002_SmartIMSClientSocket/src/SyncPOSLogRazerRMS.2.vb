' Uploads unsynced POS log rows from three local tables to the server through stored procedures,
' and flags each row IsSync = 'Y' locally once its upload succeeds. SynchronizeData handles
' SysLogRMSTNGTerminal itself, then calls the merchant services step and the exceptional records
' step in that fixed order. All three steps share one error list passed ByRef. That list decides
' whether a later step uploads anything and whether a row gets flagged. Each step resets and
' drives the same progress bar, and the run's start and end go to the file log tagged with
' SyncProcessBatchID.
Imports DevExpress.XtraEditors
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Rows are matched differently per table: the terminal log and exceptional records by RecordID,
''' merchant services by DocumentNo.
''' </summary>
Public Class SyncPOSLogRazerRMS
    Inherits SmartSync

    ''' <summary>
    ''' To trigger download all or upload only for Master tables.
    ''' </summary>
    ''' <param name="DownloadAll"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DownloadAll As Boolean)
        ' Stores the choice in the inherited IsFreshDownloadAll. The upload steps in this class
        ' select rows only by IsSync = 'N', whatever this flag holds.
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Both version values are compared as strings against fixed texts. If either check fails, the
    ''' method returns without logging or uploading anything.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        '------- Compare POSVersion -------
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then

            ''<====================Begin====================>   16 Nov 2017

            SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Log Razer RMS Upload", SyncProcessBatchID), "", "")
            ' Read once per step and sent as AcLocationID with every row of this table.
            Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload

            ' Rows go up in ascending RecordID order, so older log entries are sent first.
            Dim myCmd_SysLogRMSTMGTerminal As New SmartSQLClientCommand("SELECT * FROM SysLogRMSTNGTerminal WHERE IsSync = 'N' ORDER BY RecordID ") 'To avoid wrong changes in the SQL
            ' A failed select reports into eRscMaster rather than throwing, which is why the count
            ' is checked next.
            Dim dtSysLogRMSTMGTerminalUpload As DataTable = myCmd_SysLogRMSTMGTerminal.ExecuteDataTable(eRscMaster)
            ' The whole list is tested, so errors already in the list the caller passed in also
            ' make this table be skipped.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The maximum equals the row count and each row adds one, so with 5 rows the bar
                ' runs 1 to 5 and ends full.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysLogRMSTMGTerminalUpload.Rows.Count)
                For Each drToSync As DataRow In dtSysLogRMSTMGTerminalUpload.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' The loop runs on the caller's thread. DoEvents lets the form repaint and
                    ' handle input between rows.
                    Application.DoEvents()

                    ' A new builder per row holds only this row's script, so text from a failed
                    ' row never reaches the next one.
                    Dim sb As New StringBuilder

                    ' The placeholders are filled by the SetParameter calls below. The generated
                    ' script is then run by a separate SmartCommand inside the Try.
                    Dim SCExec As New SmartCommand("Exec pfSyncAcPOSSysLogRMSTNGTerminalInsert @AcLocationID#s, @RecordID#n, @DocumentNo#s, @MessageType#s, @RequestHexString#s, @AcPersonalID#s, @RequestTime#t, @ServiceType#s ")
                    SCExec.SetParameter("AcLocationID", POSCounterUpload)
                    ' This conversion runs before the Try. A null RecordID throws out of
                    ' SynchronizeData and ends the whole upload, unlike the per-row errors caught
                    ' below.
                    SCExec.SetParameter("RecordID", Convert.ToInt64(drToSync("RecordID")))
                    ' ToString on DBNull yields an empty string, so null text columns are sent as
                    ' empty strings, not NULL.
                    SCExec.SetParameter("DocumentNo", drToSync("DocumentNo").ToString)
                    SCExec.SetParameter("MessageType", drToSync("MessageType").ToString)
                    SCExec.SetParameter("RequestHexString", drToSync("RequestHexString").ToString)
                    SCExec.SetParameter("AcPersonalID", drToSync("UserCode").ToString)
                    ' A null RequestTime is sent as 1 January 3000.
                    Dim dtRequestTime As New Date(3000, 1, 1)
                    If Not IsDBNull(drToSync("RequestTime")) Then
                        dtRequestTime = Convert.ToDateTime(drToSync("RequestTime"))
                    End If
                    SCExec.SetParameter("RequestTime", dtRequestTime)
                    SCExec.SetParameter("ServiceType", drToSync("ServiceType").ToString)

                    sb.AppendLine(SCExec.GenerateScript(False))

                    ' eLocal starts empty. It is then replaced by the flag update's result or
                    ' given the exception text.
                    Dim eLocal As New SmartAccErrMsgList

                    Try
                        Dim SC As New SmartCommand(sb.ToString)
                        ' ExecuteNonQueryCommand reports errors by adding to eRscMaster, so growth
                        ' past this snapshot marks this row as failed.
                        Dim vErrCountBefore As Integer = eRscMaster.Count
                        SC.ExecuteNonQueryCommand(eRscMaster)

                        ' A row is marked 'Y' only when its own upload added no error to
                        ' eRscMaster. A row left 'N' is picked up again on the next run.
                        If eRscMaster.Count = vErrCountBefore Then

                            Dim myCmd As New SqlCommand
                            myCmd.CommandType = CommandType.Text
                            myCmd.CommandText = "UPDATE SysLogRMSTNGTerminal SET IsSync = 'Y' WHERE RecordID = @RecordID"
                            Using mySqlCommand As SqlCommand = myCmd
                                ' The parameter is typed BigInt, so only the single row with this
                                ' RecordID is flagged.
                                mySqlCommand.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = drToSync("RecordID")

                                ' .Result blocks until the update completes, so the next row
                                ' starts only after this one is flagged. A faulted task throws
                                ' here and is caught below.
                                eLocal = SmartSQLClient.Instance.ExecuteNonQueryAsync(mySqlCommand).Result
                                If eLocal.Count > 0 Then
                                    ' A failed flag update leaves the row 'N' even though its
                                    ' insert ran, so the next run sends it again.
                                    eRscMaster.Add(eLocal.Text)
                                End If
                            End Using
                        End If

                    Catch ex As Exception
                        ' The row stays 'N' and the loop continues with the next row. Only the
                        ' null RecordID conversion outside the Try ends the run.
                        eLocal.Add(ex.ToString)
                        eRscMaster.Add(eLocal.Text)
                    End Try


                Next
            End If

            '------- AcCSMRazerMerchantServices -------
            DoSyncAcCSMRazerMerchantServices(pbarMaster, eRscMaster)

            '------- AcPOSSysLogRazerRMSExceptionalTrxRecords -------
            DoSyncAcPOSSysLogRazerRMSExceptionalTrxRecords(pbarMaster, eRscMaster)

            ' The end entry carries the text of every error gathered across all three steps, or a
            ' bare "End" when there were none.
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Log Razer RMS Upload", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS Log Razer RMS Upload", SyncProcessBatchID), "", "")
            End If
            '//<====================End====================>   16 Nov 2017
        End If
    End Sub

    ''' <summary>
    ''' Uploads AcCSMRazerMerchantServices rows with IsSync = 'N' in the same way as the terminal
    ''' log. Each row goes through pfSyncAcCSMRazerMerchantServicesInsert and is flagged 'Y' by
    ''' DocumentNo when no error was added.
    ''' </summary>
    Private Sub DoSyncAcCSMRazerMerchantServices(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        '------- AcCSMRazerMerchantServices -------
        Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload

        ' Rows go up in DocumentNo order. No numeric key is converted here, so no single column
        ' can throw before the Try.
        Dim myCmd_AcCSMRazerMerchantServices As New SmartSQLClientCommand("SELECT * FROM AcCSMRazerMerchantServices WHERE IsSync = 'N' ORDER BY DocumentNo ") 'To avoid wrong changes in the SQL

        Dim dtUpload_AcCSMRazerMerchantServices As DataTable = myCmd_AcCSMRazerMerchantServices.ExecuteDataTable(eRscMaster)
        ' eRscMaster already holds the terminal step's errors. Even one failed terminal row makes
        ' this check skip the whole table this run.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtUpload_AcCSMRazerMerchantServices.Rows.Count)
            For Each drToSync As DataRow In dtUpload_AcCSMRazerMerchantServices.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim sb As New StringBuilder

                Dim SCExec As New SmartCommand("Exec pfSyncAcCSMRazerMerchantServicesInsert @DocumentNo#s, @RMSCategory#s, @AcRazerMerchantServiceID#s, @AcStockID#s, @AcStockUOMID#s, @RMSProductCode#s, @ReferenceNo#s, @BillReferenceNo1#s, @BillReferenceNo2#s, @BillReferenceNo3#s, @BillReferenceNo4#s, @BillAccount#s, @BillAmount#n, @RMSAuthToken#s, @RMSOrderID#s, @ReloadSerialNo#s, @ReloadEncryptedPin#s, @ExpiryDate#t, @RMSInstruction#s, @TrxDateTime#t, @TrxStatus#s, @IsPrinted#s, @TNGStartPurse#n, @TNGEndPurse#n, @AcLocationID#s ")

                SCExec.SetParameter("DocumentNo", drToSync("DocumentNo").ToString)
                SCExec.SetParameter("RMSCategory", drToSync("RMSCategory").ToString)
                SCExec.SetParameter("AcRazerMerchantServiceID", drToSync("AcRazerMerchantServiceID").ToString)
                SCExec.SetParameter("AcStockID", drToSync("AcStockID").ToString)
                SCExec.SetParameter("AcStockUOMID", drToSync("AcStockUOMID").ToString)
                SCExec.SetParameter("RMSProductCode", drToSync("RMSProductCode").ToString)
                SCExec.SetParameter("ReferenceNo", drToSync("ReferenceNo").ToString)
                SCExec.SetParameter("BillReferenceNo1", drToSync("BillReferenceNo1").ToString)
                SCExec.SetParameter("BillReferenceNo2", drToSync("BillReferenceNo2").ToString)
                SCExec.SetParameter("BillReferenceNo3", drToSync("BillReferenceNo3").ToString)
                SCExec.SetParameter("BillReferenceNo4", drToSync("BillReferenceNo4").ToString)
                SCExec.SetParameter("BillAccount", drToSync("BillAccount").ToString)
                ' A null BillAmount is sent as 0.
                Dim nBillAmount As Decimal = 0
                If Not IsDBNull(drToSync("BillAmount")) Then
                    nBillAmount = Convert.ToDecimal(drToSync("BillAmount"))
                End If
                SCExec.SetParameter("BillAmount", nBillAmount)
                SCExec.SetParameter("RMSAuthToken", drToSync("RMSAuthToken").ToString)
                SCExec.SetParameter("RMSOrderID", drToSync("RMSOrderID").ToString)
                SCExec.SetParameter("ReloadSerialNo", drToSync("ReloadSerialNo").ToString)
                SCExec.SetParameter("ReloadEncryptedPin", drToSync("ReloadEncryptedPin").ToString)
                ' Null ExpiryDate and TrxDateTime values are sent as 1 January 3000.
                Dim dtExpiryDate As New Date(3000, 1, 1)
                If Not IsDBNull(drToSync("ExpiryDate")) Then
                    dtExpiryDate = Convert.ToDateTime(drToSync("ExpiryDate"))
                End If
                SCExec.SetParameter("ExpiryDate", dtExpiryDate)
                SCExec.SetParameter("RMSInstruction", drToSync("RMSInstruction").ToString)
                Dim dtTrxDateTime As New Date(3000, 1, 1)
                If Not IsDBNull(drToSync("TrxDateTime")) Then
                    dtTrxDateTime = Convert.ToDateTime(drToSync("TrxDateTime"))
                End If
                SCExec.SetParameter("TrxDateTime", dtTrxDateTime)
                SCExec.SetParameter("TrxStatus", drToSync("TrxStatus").ToString)
                SCExec.SetParameter("IsPrinted", drToSync("IsPrinted").ToString)
                ' A null purse value is sent as 0, the same as a purse that really held 0.
                Dim nTNGStartPurse As Decimal = 0
                If Not IsDBNull(drToSync("TNGStartPurse")) Then
                    nTNGStartPurse = Convert.ToDecimal(drToSync("TNGStartPurse"))
                End If
                SCExec.SetParameter("TNGStartPurse", nTNGStartPurse)
                Dim nTNGEndPurse As Decimal = 0
                If Not IsDBNull(drToSync("TNGEndPurse")) Then
                    nTNGEndPurse = Convert.ToDecimal(drToSync("TNGEndPurse"))
                End If
                SCExec.SetParameter("TNGEndPurse", nTNGEndPurse)
                ' AcLocationID is the last placeholder here, unlike the other two steps where it
                ' comes first.
                SCExec.SetParameter("AcLocationID", POSCounterUpload)

                sb.AppendLine(SCExec.GenerateScript(False))

                Dim eLocal As New SmartAccErrMsgList

                Try
                    Dim SC As New SmartCommand(sb.ToString)
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    SC.ExecuteNonQueryCommand(eRscMaster)

                    ' This follows the same rule as the terminal step: the row is flagged only if
                    ' its insert added nothing to eRscMaster.
                    If eRscMaster.Count = vErrCountBefore Then

                        Dim myCmd As New SqlCommand
                        myCmd.CommandType = CommandType.Text
                        ' The match is on DocumentNo alone, so every local row sharing that
                        ' DocumentNo is flagged 'Y' together.
                        myCmd.CommandText = "UPDATE AcCSMRazerMerchantServices SET IsSync = 'Y' WHERE DocumentNo = @DocumentNo"
                        Using mySqlCommand As SqlCommand = myCmd
                            mySqlCommand.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drToSync("DocumentNo")

                            eLocal = SmartSQLClient.Instance.ExecuteNonQueryAsync(mySqlCommand).Result
                            If eLocal.Count > 0 Then
                                eRscMaster.Add(eLocal.Text)
                            End If
                        End Using
                    End If

                Catch ex As Exception
                    ' The exception text goes into the shared list. The row stays 'N', and the
                    ' exceptional records step is skipped this run.
                    eLocal.Add(ex.ToString)
                    eRscMaster.Add(eLocal.Text)
                End Try


            Next
        End If
    End Sub

    ''' <summary>
    ''' Uploads AcRazerRMSExceptionalTrxRecords rows with IsSync = 'N' through
    ''' pfSyncAcPOSSysLogRazerRMSExceptionalTrxRecordsInsert and flags each successful row by
    ''' RecordID. It runs last, so errors from either earlier step stop it.
    ''' </summary>
    Private Sub DoSyncAcPOSSysLogRazerRMSExceptionalTrxRecords(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        '------- AcPOSSysLogRazerRMSExceptionalTrxRecords -------
        Dim POSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload

        Dim myCmd_AcRazerRMSExceptionalTrxRecords As New SmartSQLClientCommand("SELECT * FROM AcRazerRMSExceptionalTrxRecords WHERE IsSync = 'N' ORDER BY RecordID ") 'To avoid wrong changes in the SQL
        Dim dtUpload_AcRazerRMSExceptionalTrxRecords As DataTable = myCmd_AcRazerRMSExceptionalTrxRecords.ExecuteDataTable(eRscMaster)
        ' Any error from the terminal or merchant services step leaves the count above 0, and then
        ' no exceptional record is uploaded.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtUpload_AcRazerRMSExceptionalTrxRecords.Rows.Count)
            For Each drToSync As DataRow In dtUpload_AcRazerRMSExceptionalTrxRecords.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim sb As New StringBuilder

                Dim SCExec As New SmartCommand("Exec pfSyncAcPOSSysLogRazerRMSExceptionalTrxRecordsInsert @AcLocationID#s, @RecordID#n, @ReferenceNo#s, @RMSProductCode#s, @RMSAuthToken#s, @RMSOrderID#s, @TrxDateTime#t, @TrxStatus#s")
                SCExec.SetParameter("AcLocationID", POSCounterUpload)
                ' This conversion is also outside the Try. A null RecordID here ends
                ' SynchronizeData before the end entry is logged.
                SCExec.SetParameter("RecordID", Convert.ToInt64(drToSync("RecordID")))
                SCExec.SetParameter("ReferenceNo", drToSync("ReferenceNo").ToString)
                SCExec.SetParameter("RMSProductCode", drToSync("RMSProductCode").ToString)
                SCExec.SetParameter("RMSAuthToken", drToSync("RMSAuthToken").ToString)
                SCExec.SetParameter("RMSOrderID", drToSync("RMSOrderID").ToString)
                ' A null TrxDateTime is sent as 1 January 3000.
                Dim dtTrxDateTime As New Date(3000, 1, 1)
                If Not IsDBNull(drToSync("TrxDateTime")) Then
                    dtTrxDateTime = Convert.ToDateTime(drToSync("TrxDateTime"))
                End If
                SCExec.SetParameter("TrxDateTime", dtTrxDateTime)
                SCExec.SetParameter("TrxStatus", drToSync("TrxStatus").ToString)

                sb.AppendLine(SCExec.GenerateScript(False))

                Dim eLocal As New SmartAccErrMsgList

                Try
                    Dim SC As New SmartCommand(sb.ToString)
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    SC.ExecuteNonQueryCommand(eRscMaster)

                    ' The row is flagged only when the insert added no error. Otherwise it stays
                    ' 'N' and is retried on a later run.
                    If eRscMaster.Count = vErrCountBefore Then

                        Dim myCmd As New SqlCommand
                        myCmd.CommandType = CommandType.Text
                        myCmd.CommandText = "UPDATE AcRazerRMSExceptionalTrxRecords SET IsSync = 'Y' WHERE RecordID = @RecordID"
                        Using mySqlCommand As SqlCommand = myCmd
                            ' The same BigInt RecordID match as the terminal log, so exactly this
                            ' one record is flagged.
                            mySqlCommand.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = drToSync("RecordID")

                            eLocal = SmartSQLClient.Instance.ExecuteNonQueryAsync(mySqlCommand).Result
                            If eLocal.Count > 0 Then
                                eRscMaster.Add(eLocal.Text)
                            End If
                        End Using
                    End If

                Catch ex As Exception
                    eLocal.Add(ex.ToString)
                    ' After an exception the loop goes on with the next record, and that error
                    ' text appears in the end log entry.
                    eRscMaster.Add(eLocal.Text)
                End Try


            Next
        End If
    End Sub

End Class
