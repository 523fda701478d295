''' <summary>
''' Uploads unsent e-pay terminal log rows and then unsent e-pay service transactions to the server,
''' flagging each local row as sent once its upload succeeds. SynchronizeData checks the POS and
''' DynaMod versions and sends each SysLogEPayTerminal row still marked 'N' through one
''' stored-procedure call. It then hands over to DoSyncAcCSMEPayServices, which does the same for
''' AcCSMEPayServices rows keyed by DocumentNo. Both passes share the eRscMaster error list and the
''' same progress bar, which is reset for each pass, and the final log entry is written only after
''' both.
''' </summary>
Public Class SyncPOSLogEPayService
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Higher minimums than the credit-card upload; if either version string is below its
        ' minimum, the method returns at once with no error added and nothing logged, so the
        ' caller sees an unsupported install as a clean run.
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.4 Build 0007" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0012" Then
            SmartFileLogger.Instance.WriteToLog("Start", $"{"POS Log EPay Service Upload"} ({SyncProcessBatchID})", "", "")
        Else
            Exit Sub
        End If

        Dim mstAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        Dim cmdHead As SmartSQLClientCommand
        Dim dtbHead As DataTable
        Dim drwHead As DataRow

        cmdHead = New SmartSQLClientCommand("SELECT * FROM SysLogEPayTerminal WHERE IsSync = 'N' ORDER BY RecordID ")
        dtbHead = cmdHead.ExecuteDataTable(eRscMaster)

        ' Any error already in eRscMaster, including one passed in by the caller, skips every
        ' terminal row.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbHead.Rows.Count)

            For Each drwHead In dtbHead.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                Application.DoEvents()

                Dim sbStringBuilder As New System.Text.StringBuilder

                ' Placeholders are filled by name through SetParameter below, so each name here
                ' must match one of those keys exactly.
                Dim cmdSync As New SmartCommand("Exec pfSyncAcPOSSysLogEPayTerminalInsert @DocumentNo#s, @InternalReferenceNo#s, @ReferenceNo#s, @BillAccount#s, @BillAmount#n, " _
                                                & "@MessageType#s, @ResponseResult#s, @UserCode#s, @RequestTime#t, @ServiceType#s, @AcLocationID#s, @AcTerminalID#s ")

                cmdSync.SetParameter("DocumentNo", drwHead.Item("DocumentNo").ToString())
                cmdSync.SetParameter("InternalReferenceNo", drwHead.Item("InternalReferenceNo").ToString())
                cmdSync.SetParameter("ReferenceNo", drwHead.Item("ReferenceNo").ToString())
                cmdSync.SetParameter("BillAccount", drwHead.Item("BillAccount").ToString())
                ' A null BillAmount is sent as 0; a stored 12.50 reaches the parameter as the
                ' Double 12.5.
                Dim decBillAmount As Decimal = 0D
                If Not IsDBNull(drwHead.Item("BillAmount")) Then
                    decBillAmount = Convert.ToDecimal(drwHead.Item("BillAmount"))
                End If
                cmdSync.SetParameter("BillAmount", Convert.ToDouble(decBillAmount))
                cmdSync.SetParameter("MessageType", drwHead.Item("MessageType").ToString())
                cmdSync.SetParameter("ResponseResult", drwHead.Item("ResponseResult").ToString())
                cmdSync.SetParameter("UserCode", drwHead.Item("UserCode").ToString())
                ' RequestTime has no DBNull check and is converted outside the Try, so a null here
                ' ends the whole method with an exception rather than an entry in eRscMaster.
                cmdSync.SetParameter("RequestTime", Convert.ToDateTime(drwHead.Item("RequestTime")))
                cmdSync.SetParameter("ServiceType", drwHead.Item("ServiceType").ToString())
                cmdSync.SetParameter("AcLocationID", mstAcLocationID)
                ' The terminal comes from each row's own AcTerminalID, while the location is the
                ' single value read once above.
                cmdSync.SetParameter("AcTerminalID", drwHead.Item("AcTerminalID").ToString())

                sbStringBuilder.AppendLine(cmdSync.GenerateScript(False))

                Dim eReturn As New SmartAccErrMsgList
                Try
                    Dim cmdScript As New SmartCommand(sbStringBuilder.ToString())
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    cmdScript.ExecuteNonQueryCommand(eRscMaster)

                    ' A row is marked only when its own upload added no error to eRscMaster. A
                    ' row left 'N' is sent again on the next run.
                    If eRscMaster.Count = vErrCountBefore Then
                        Dim cmdCommand As New SqlClient.SqlCommand()
                        cmdCommand.CommandType = CommandType.Text
                        cmdCommand.CommandText = "UPDATE SysLogEPayTerminal SET IsSync = 'Y' WHERE RecordID = @RecordID"

                        Using cmdCommand
                            cmdCommand.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = drwHead.Item("RecordID")
                            ' .Result waits for the update to finish before the next row starts.
                            eReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCommand).Result

                            If eReturn.Count > 0 Then
                                eRscMaster.Add(eReturn.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    eReturn.Add(ex.ToString)
                    eRscMaster.Add(eReturn.Text)
                End Try
            Next
        End If

        ' This runs even after errors above; only errors from its own select skip the service
        ' transactions. It also resets the progress bar for this second pass.
        Call DoSyncAcCSMEPayServices(pbarMaster, eRscMaster)

        ' Errors from both passes, and any passed in, are written together here.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Log EPay Service Upload"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"{"POS Log EPay Service Upload"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Second pass, run once per SynchronizeData call: uploads AcCSMEPayServices rows still marked
    ''' 'N' and marks each sent row 'Y' by DocumentNo. Unlike the first pass, it compares the error
    ''' count before and after its own select, so errors left by the terminal rows do not stop it;
    ''' only a failed select here does.
    ''' </summary>
    Private Sub DoSyncAcCSMEPayServices(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim mstAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        Dim cmdHead As SmartSQLClientCommand
        Dim dtbHead As DataTable
        Dim drwHead As DataRow

        ' Rows are sent in DocumentNo order.
        cmdHead = New SmartSQLClientCommand("SELECT * FROM AcCSMEPayServices WHERE IsSync = 'N' ORDER BY DocumentNo ")
        Dim vErrCountBeforeSelect As Integer = eRscMaster.Count
        dtbHead = cmdHead.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = vErrCountBeforeSelect Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbHead.Rows.Count)

            For Each drwHead In dtbHead.Rows
                ' The maximum was reset above to this table's row count, so the position counts
                ' this pass from 1.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                Application.DoEvents()

                Dim sbStringBuilder As New System.Text.StringBuilder

                Dim cmdSync As New SmartCommand("Exec pfSyncAcCSMEPayServicesInsert @DocumentNo#s, @AcEPayServiceProductID#s, @AcStockID#s, @AcStockUOMID#s, @EPayCategory#s, @EPayProductCode#s, @EPayTransRef#s, " _
                                                 & "@BillReferenceNo1#s, @BillReferenceNo2#s, @BillReferenceNo3#s, @BillReferenceNo4#s, @BillReferenceNo5#s, @BillAccount#s, @BillAmount#n, @ReloadSerialNo#s, @ReloadEncryptedPin#s, " _
                                                 & "@ExpiryDate#t, @EPayInstruction#s, @TrxDateTime#t, @TrxStatus#s, @IsPrinted#s, @AcLocationID#s, @AcTerminalID#s ")

                cmdSync.SetParameter("DocumentNo", drwHead.Item("DocumentNo").ToString())
                cmdSync.SetParameter("AcEPayServiceProductID", drwHead.Item("AcEPayServiceProductID").ToString())
                cmdSync.SetParameter("AcStockID", drwHead.Item("AcStockID").ToString())
                cmdSync.SetParameter("AcStockUOMID", drwHead.Item("AcStockUOMID").ToString())
                cmdSync.SetParameter("EPayCategory", drwHead.Item("EPayCategory").ToString())
                cmdSync.SetParameter("EPayProductCode", drwHead.Item("EPayProductCode").ToString())
                cmdSync.SetParameter("EPayTransRef", drwHead.Item("EPayTransRef").ToString())
                cmdSync.SetParameter("BillReferenceNo1", drwHead.Item("BillReferenceNo1").ToString())
                cmdSync.SetParameter("BillReferenceNo2", drwHead.Item("BillReferenceNo2").ToString())
                cmdSync.SetParameter("BillReferenceNo3", drwHead.Item("BillReferenceNo3").ToString())
                cmdSync.SetParameter("BillReferenceNo4", drwHead.Item("BillReferenceNo4").ToString())
                cmdSync.SetParameter("BillReferenceNo5", drwHead.Item("BillReferenceNo5").ToString())
                cmdSync.SetParameter("BillAccount", drwHead.Item("BillAccount").ToString())
                ' Same null handling as the terminal pass: a missing BillAmount is sent as 0.
                Dim decBillAmount As Decimal = 0D
                If Not IsDBNull(drwHead.Item("BillAmount")) Then
                    decBillAmount = Convert.ToDecimal(drwHead.Item("BillAmount"))
                End If
                cmdSync.SetParameter("BillAmount", Convert.ToDouble(decBillAmount))
                cmdSync.SetParameter("ReloadSerialNo", drwHead.Item("ReloadSerialNo").ToString())
                ' Sent as stored; no decryption happens here.
                cmdSync.SetParameter("ReloadEncryptedPin", drwHead.Item("ReloadEncryptedPin").ToString())

                ' A null ExpiryDate is sent as 1 January 3000 so the procedure always receives a
                ' date; a real date passes through unchanged.
                Dim dtmExpiryDate As Date = New Date(3000, 1, 1)
                If Not IsDBNull(drwHead.Item("ExpiryDate")) Then
                    dtmExpiryDate = Convert.ToDateTime(drwHead.Item("ExpiryDate"))
                End If
                cmdSync.SetParameter("ExpiryDate", dtmExpiryDate)

                cmdSync.SetParameter("EPayInstruction", drwHead.Item("EPayInstruction").ToString())

                ' TrxDateTime follows the same rule, so unlike RequestTime in the first pass, a
                ' null here does not throw.
                Dim dtmTrxDateTime As Date = New Date(3000, 1, 1)
                If Not IsDBNull(drwHead.Item("TrxDateTime")) Then
                    dtmTrxDateTime = Convert.ToDateTime(drwHead.Item("TrxDateTime"))
                End If
                cmdSync.SetParameter("TrxDateTime", dtmTrxDateTime)

                cmdSync.SetParameter("TrxStatus", drwHead.Item("TrxStatus").ToString())
                cmdSync.SetParameter("IsPrinted", drwHead.Item("IsPrinted").ToString())
                cmdSync.SetParameter("AcLocationID", mstAcLocationID)
                cmdSync.SetParameter("AcTerminalID", drwHead.Item("AcTerminalID").ToString())

                sbStringBuilder.AppendLine(cmdSync.GenerateScript(False))

                Dim eReturn As New SmartAccErrMsgList
                Try
                    Dim cmdScript As New SmartCommand(sbStringBuilder.ToString())
                    ' The snapshot is taken after the row's parameters are built, so only errors
                    ' from running this row's script decide whether it is marked.
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    cmdScript.ExecuteNonQueryCommand(eRscMaster)

                    If eRscMaster.Count = vErrCountBefore Then
                        Dim cmdCommand As New SqlClient.SqlCommand()
                        cmdCommand.CommandType = CommandType.Text
                        ' Marks by DocumentNo, so every local row with this DocumentNo is flagged
                        ' at once; rows already read into dtbHead are still sent later in this
                        ' loop.
                        cmdCommand.CommandText = "UPDATE AcCSMEPayServices SET IsSync = 'Y' WHERE DocumentNo = @DocumentNo"

                        Using cmdCommand
                            ' The value is the row's raw DocumentNo field, not its ToString text.
                            cmdCommand.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drwHead.Item("DocumentNo")
                            eReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCommand).Result

                            If eReturn.Count > 0 Then
                                eRscMaster.Add(eReturn.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' After an exception nothing more is done for this row, and the loop goes on
                    ' to the next.
                    eReturn.Add(ex.ToString)
                    eRscMaster.Add(eReturn.Text)
                End Try
            Next
        End If
    End Sub
End Class
