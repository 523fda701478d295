Imports SmartAccLibrary.SmartAcc
Imports DevExpress.XtraEditors
Imports System.Text
''' <summary>
''' Uploads three kinds of local records still flagged IsSync = 'N'. Each row is set to 'Y' only
''' after its insert command succeeds, so unmarked rows are sent again on the next run.
''' </summary>
Public Class SyncPOSLogRazerRMS
    Inherits SmartSync

    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Order is terminal logs, then merchant service transactions, then exceptional records, all
    ''' sharing eRscMaster. Each stage checks that list before its loop, so any error in an earlier
    ''' stage skips all later stages for this run.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Opens the log entry; the End entries written at the close of SynchronizeData use the
        ' same title and the inherited SyncProcessBatchID, so a run's start and end can be matched
        ' in the log.
        SmartFileLogger.Instance.WriteToLog("Start", $"POS Log Razer RMS Upload ({SyncProcessBatchID})", "", "")
        ' The upload counter's location, not the download one, is sent with every record.
        Dim _AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Only rows still at 'N' are read, oldest RecordID first. SELECT * returns every column,
        ' and the loop reads them by name, so each column used below must exist in the table.
        Dim _CmdSysLogRMSTNGTerminal As New SmartSQLClientCommand("SELECT * FROM SysLogRMSTNGTerminal WHERE IsSync = 'N' ORDER BY RecordID ")
        ' Query failures are gathered into eRscMaster, which is why the next line tests the list's
        ' count rather than the returned table.
        Dim _dtSysLogRMSTNGTerminal As DataTable = _CmdSysLogRMSTNGTerminal.ExecuteDataTable(eRscMaster)
        ' eRscMaster is ByRef and may already hold entries from the caller. A non-empty list skips
        ' this loop, and each later stage runs the same check, so all three stages skip.
        If eRscMaster.Count = 0 Then
            ' Each stage resets the bar to 0 and its maximum to that stage's row count. For
            ' example, 40 pending rows give a maximum of 40, and the bar reaches 40 after the last
            ' row, whether or not that row uploaded.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, _dtSysLogRMSTNGTerminal.Rows.Count)
            For Each dr As DataRow In _dtSysLogRMSTNGTerminal.Rows
                ' The bar moves before the row is sent, so it counts rows attempted, including
                ' ones that later fail.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' Lets queued window messages, such as repaints of the progress bar, run between
                ' rows while this loop holds the thread.
                Application.DoEvents()
                Dim sb1 As New StringBuilder
                ' Each placeholder's suffix matches the kind of value set below: text for #s,
                ' Int64 or Double for #n, and DateTime for #t.
                Dim sc1 As New SmartCommand("Exec pfSyncAcPOSSysLogRMSTNGTerminalInsert @AcLocationID#s, @RecordID#n, @DocumentNo#s, @MessageType#s, @RequestHexString#s, @AcPersonalID#s, @RequestTime#t, @ServiceType#s ")
                With sc1
                    .SetParameter("AcLocationID", _AcLocationID)
                    ' Convert.ToInt64 throws on a null or non-numeric RecordID. This runs before
                    ' the Try, so such a row ends SynchronizeData with an exception instead of
                    ' adding an entry to eRscMaster.
                    .SetParameter("RecordID", Convert.ToInt64(dr("RecordID")))
                    ' ToString turns DBNull into an empty string, so null text columns are sent as
                    ' "".
                    .SetParameter("DocumentNo", dr("DocumentNo").ToString)
                    .SetParameter("MessageType", dr("MessageType").ToString)
                    .SetParameter("RequestHexString", dr("RequestHexString").ToString)
                    ' The local UserCode column is sent under the parameter name AcPersonalID.
                    .SetParameter("AcPersonalID", dr("UserCode").ToString)
                    ' A null RequestTime is sent as 3000-01-01 00:00. Any other value goes through
                    ' Convert.ToDateTime.
                    Dim _RequestTime As DateTime = New DateTime(3000, 1, 1)
                    If Not IsDBNull(dr("RequestTime")) Then
                        _RequestTime = Convert.ToDateTime(dr("RequestTime"))
                    End If
                    .SetParameter("RequestTime", _RequestTime)
                    .SetParameter("ServiceType", dr("ServiceType").ToString)
                End With

                ' The filled command is rendered with GenerateScript(False) and run as a separate
                ' command. sb1 only ever holds this one row.
                sb1.AppendLine(sc1.GenerateScript(False))
                ' A new list for each row holds only this row's marking errors or exception text.
                ' Its combined Text is then added to eRscMaster as a single entry.
                Dim eScErrmsg As New SmartAccErrMsgList
                Try
                    Dim cmd As New SmartCommand(sb1.ToString())
                    ' The count is taken just before this row's command runs. For example, if row
                    ' 3 failed and left 1 entry, row 4 is compared against 1, so one failed row
                    ' does not stop later rows from being sent and marked.
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    cmd.ExecuteNonQueryCommand(eRscMaster)
                    ' A row is marked 'Y' only when its own upload added no error to the
                    ' cumulative eRscMaster.
                    If eRscMaster.Count = vErrCountBefore Then
                        ' Marking goes through a plain SqlCommand run by SmartSQLClient,
                        ' separately from the insert. The two steps do not share a transaction.
                        Using sc As New System.Data.SqlClient.SqlCommand
                            sc.CommandType = CommandType.Text
                            ' If this update fails, the row stays 'N' even though it was already
                            ' inserted, and it is resent next run.
                            sc.CommandText = "UPDATE SysLogRMSTNGTerminal SET IsSync = 'Y' WHERE RecordID = @RecordID"
                            ' The raw row value is bound as BigInt, matching the key the row was
                            ' selected by.
                            sc.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = dr("RecordID")
                            ' Blocking on .Result keeps the rows strictly one after another: a row
                            ' is marked before the next row starts uploading.
                            eScErrmsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sc).Result
                            If eScErrmsg.Count > 0 Then
                                eRscMaster.Add(eScErrmsg.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' The Catch covers building, running and marking. Any exception there leaves
                    ' the row at 'N' and records its full text, stack included, in eRscMaster.
                    eScErrmsg.Add(ex.ToString)
                    eRscMaster.Add(eScErrmsg.Text)
                End Try
            Next
        End If
        ' Called even when the step above failed. Its own error check then skips its work.
        DoSyncAcCSMRazerMerchantServices(pbarMaster, eRscMaster)
        ' Runs last, with its own empty-list check, after the merchant services stage has added
        ' any errors of its own.
        DoSyncAcPOSSysLogRazerRMSExceptionalTrxRecords(pbarMaster, eRscMaster)

        ' Any entry from any stage or row puts the full accumulated error text into the End log
        ' entry. A run with no errors logs a plain End.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS Log Razer RMS Upload ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS Log Razer RMS Upload ({SyncProcessBatchID})", "", "")
        End If
    End Sub
    ''' <summary>
    ''' Same upload-then-mark pattern for bill-payment and reload transactions, keyed by DocumentNo
    ''' instead of RecordID.
    ''' </summary>
    Private Sub DoSyncAcCSMRazerMerchantServices(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Each stage reads the upload counter location again rather than receiving it from
        ' SynchronizeData.
        Dim _AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Rows are uploaded in DocumentNo order, and that is also the key used to mark them.
        Dim _CmdAcCSMRazerMerchantServices As New SmartSQLClientCommand("SELECT * FROM AcCSMRazerMerchantServices WHERE IsSync = 'N' ORDER BY DocumentNo ")
        Dim _dtAcCSMRazerMerchantServices As DataTable = _CmdAcCSMRazerMerchantServices.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, _dtAcCSMRazerMerchantServices.Rows.Count)
            For Each dr As DataRow In _dtAcCSMRazerMerchantServices.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim sb1 As New StringBuilder
                ' The placeholders use the same suffix convention as the terminal log upload. Here
                ' AcLocationID is the last parameter.
                Dim sc1 As New SmartCommand("Exec pfSyncAcCSMRazerMerchantServicesInsert @DocumentNo#s, @RMSCategory#s, @AcRazerMerchantServiceID#s, @AcStockID#s, @AcStockUOMID#s, @RMSProductCode#s, @ReferenceNo#s, @BillReferenceNo1#s, @BillReferenceNo2#s, @BillReferenceNo3#s, @BillReferenceNo4#s, @BillAccount#s, @BillAmount#n, @RMSAuthToken#s, @RMSOrderID#s, @ReloadSerialNo#s, @ReloadEncryptedPin#s, @ExpiryDate#t, @RMSInstruction#s, @TrxDateTime#t, @TrxStatus#s, @IsPrinted#s, @TNGStartPurse#n, @TNGEndPurse#n, @AcLocationID#s ")
                With sc1
                    ' A null DocumentNo is sent as an empty string. When marking, however, the raw
                    ' null is bound, and under standard SQL comparison it matches no row, so such
                    ' a row stays 'N'.
                    .SetParameter("DocumentNo", dr("DocumentNo").ToString)
                    .SetParameter("RMSCategory", dr("RMSCategory").ToString)
                    .SetParameter("AcRazerMerchantServiceID", dr("AcRazerMerchantServiceID").ToString)
                    .SetParameter("AcStockID", dr("AcStockID").ToString)
                    .SetParameter("AcStockUOMID", dr("AcStockUOMID").ToString)
                    .SetParameter("RMSProductCode", dr("RMSProductCode").ToString)
                    .SetParameter("ReferenceNo", dr("ReferenceNo").ToString)
                    .SetParameter("BillReferenceNo1", dr("BillReferenceNo1").ToString)
                    .SetParameter("BillReferenceNo2", dr("BillReferenceNo2").ToString)
                    .SetParameter("BillReferenceNo3", dr("BillReferenceNo3").ToString)
                    .SetParameter("BillReferenceNo4", dr("BillReferenceNo4").ToString)
                    .SetParameter("BillAccount", dr("BillAccount").ToString)
                    ' Nulls become defaults the receiver cannot tell from real values: 0 for
                    ' amounts and purses, and 3000-01-01 for dates. For example, a row with null
                    ' BillAmount and TrxDateTime is sent as 0 and 3000-01-01 00:00.
                    Dim _BillAmount As Decimal = 0.00
                    If Not IsDBNull(dr("BillAmount")) Then
                        _BillAmount = Convert.ToDecimal(dr("BillAmount"))
                    End If
                    ' The Decimal is passed as Double, so digits beyond about 15 significant
                    ' places are lost in the conversion.
                    .SetParameter("BillAmount", Convert.ToDouble(_BillAmount))
                    .SetParameter("RMSAuthToken", dr("RMSAuthToken").ToString)
                    .SetParameter("RMSOrderID", dr("RMSOrderID").ToString)
                    .SetParameter("ReloadSerialNo", dr("ReloadSerialNo").ToString)
                    .SetParameter("ReloadEncryptedPin", dr("ReloadEncryptedPin").ToString)
                    Dim _ExpiryDate As DateTime = New DateTime(3000, 1, 1)
                    If Not IsDBNull(dr("ExpiryDate")) Then
                        _ExpiryDate = Convert.ToDateTime(dr("ExpiryDate"))
                    End If
                    .SetParameter("ExpiryDate", _ExpiryDate)
                    .SetParameter("RMSInstruction", dr("RMSInstruction").ToString)
                    Dim _TrxDateTime As DateTime = New DateTime(3000, 1, 1)
                    If Not IsDBNull(dr("TrxDateTime")) Then
                        _TrxDateTime = Convert.ToDateTime(dr("TrxDateTime"))
                    End If
                    .SetParameter("TrxDateTime", _TrxDateTime)
                    .SetParameter("TrxStatus", dr("TrxStatus").ToString)
                    ' IsPrinted is sent as text, so whatever the local column holds is passed on
                    ' as its string form.
                    .SetParameter("IsPrinted", dr("IsPrinted").ToString)
                    Dim _TNGStartPurse As Decimal = 0.00
                    If Not IsDBNull(dr("TNGStartPurse")) Then
                        _TNGStartPurse = Convert.ToDecimal(dr("TNGStartPurse"))
                    End If
                    ' The purse values follow the same rule as BillAmount: null becomes 0, and the
                    ' value is passed as Double.
                    .SetParameter("TNGStartPurse", Convert.ToDouble(_TNGStartPurse))

                    Dim _TNGEndPurse As Decimal = 0.00
                    If Not IsDBNull(dr("TNGEndPurse")) Then
                        _TNGEndPurse = Convert.ToDecimal(dr("TNGEndPurse"))
                    End If
                    .SetParameter("TNGEndPurse", Convert.ToDouble(_TNGEndPurse))
                    .SetParameter("AcLocationID", _AcLocationID)

                End With

                sb1.AppendLine(sc1.GenerateScript(False))
                Dim eScErrmsg As New SmartAccErrMsgList
                Try
                    Dim cmd As New SmartCommand(sb1.ToString())
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    cmd.ExecuteNonQueryCommand(eRscMaster)
                    ' Same per-row check: a row is marked only if its own insert left the error
                    ' count unchanged.
                    If eRscMaster.Count = vErrCountBefore Then
                        Using sc As New System.Data.SqlClient.SqlCommand
                            sc.CommandType = CommandType.Text
                            ' Marks every local row with this DocumentNo, not only the row just
                            ' sent.
                            sc.CommandText = "UPDATE AcCSMRazerMerchantServices SET IsSync = 'Y' WHERE DocumentNo = @DocumentNo"
                            ' If two pending rows share a DocumentNo, the first successful upload
                            ' marks both. The second is still in the already loaded table, though,
                            ' so it is sent again later in this same loop.
                            sc.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr("DocumentNo")
                            ' Blocks until the update finishes, so marking order follows the
                            ' DocumentNo order of the loop.
                            eScErrmsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sc).Result
                            If eScErrmsg.Count > 0 Then
                                eRscMaster.Add(eScErrmsg.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    eScErrmsg.Add(ex.ToString)
                    eRscMaster.Add(eScErrmsg.Text)
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Third stage: exceptional transaction records, using the same pattern and RecordID key as the
    ''' terminal logs.
    ''' </summary>
    Private Sub DoSyncAcPOSSysLogRazerRMSExceptionalTrxRecords(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim _AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Same RecordID ordering and 'N' filter as the terminal logs, on a separate table.
        Dim _CmdAcRazerRMSExceptionalTrxRecords As New SmartSQLClientCommand("SELECT * FROM AcRazerRMSExceptionalTrxRecords WHERE IsSync = 'N' ORDER BY RecordID ")
        Dim _dtAcRazerRMSExceptionalTrxRecords As DataTable = _CmdAcRazerRMSExceptionalTrxRecords.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Resets the shared bar again, so it shows only this stage's progress.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, _dtAcRazerRMSExceptionalTrxRecords.Rows.Count)
            For Each dr As DataRow In _dtAcRazerRMSExceptionalTrxRecords.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim sb1 As New StringBuilder
                Dim sc1 As New SmartCommand("Exec pfSyncAcPOSSysLogRazerRMSExceptionalTrxRecordsInsert @AcLocationID#s, @RecordID#n, @ReferenceNo#s, @RMSProductCode#s, @RMSAuthToken#s, @RMSOrderID#s, @TrxDateTime#t, @TrxStatus#s")
                With sc1
                    .SetParameter("AcLocationID", _AcLocationID)
                    ' As with the terminal logs, a null or non-numeric RecordID throws outside the
                    ' Try and stops the run.
                    .SetParameter("RecordID", Convert.ToInt64(dr("RecordID")))
                    .SetParameter("ReferenceNo", dr("ReferenceNo").ToString)
                    .SetParameter("RMSProductCode", dr("RMSProductCode").ToString)
                    .SetParameter("RMSAuthToken", dr("RMSAuthToken").ToString)
                    .SetParameter("RMSOrderID", dr("RMSOrderID").ToString)
                    ' A null TrxDateTime is sent as 3000-01-01.
                    Dim _TrxDateTime As DateTime = New DateTime(3000, 1, 1)
                    If Not IsDBNull(dr("TrxDateTime")) Then
                        _TrxDateTime = Convert.ToDateTime(dr("TrxDateTime"))
                    End If
                    .SetParameter("TrxDateTime", _TrxDateTime)
                    .SetParameter("TrxStatus", dr("TrxStatus").ToString)
                End With
                sb1.AppendLine(sc1.GenerateScript(False))
                Dim eScErrmsg As New SmartAccErrMsgList
                Try
                    ' The one-row script rendered above is run as its own command, and its errors
                    ' go straight into eRscMaster.
                    Dim cmd As New SmartCommand(sb1.ToString())
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    cmd.ExecuteNonQueryCommand(eRscMaster)
                    ' Marks the row only when the insert added nothing to eRscMaster.
                    If eRscMaster.Count = vErrCountBefore Then
                        Using sc As New System.Data.SqlClient.SqlCommand
                            sc.CommandType = CommandType.Text
                            sc.CommandText = "UPDATE AcRazerRMSExceptionalTrxRecords SET IsSync = 'Y' WHERE RecordID = @RecordID"
                            sc.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = dr("RecordID")
                            ' A failed update adds its error text, and the row is sent again on
                            ' the next run.
                            eScErrmsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sc).Result
                            If eScErrmsg.Count > 0 Then
                                eRscMaster.Add(eScErrmsg.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' An exception leaves this row unmarked. The loop then carries on with the
                    ' next RecordID.
                    eScErrmsg.Add(ex.ToString)
                    eRscMaster.Add(eScErrmsg.Text)
                End Try
            Next
        End If
    End Sub

End Class
