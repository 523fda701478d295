' Uploads locally stored POS cash bank-in documents, each a header with its detail lines, and
' posts them, one document at a time. For each header read locally, a single script is assembled:
' the header insert, one insert per detail line, then the posting call. That script runs as one
' batch, and the document is marked as synced only if the batch reported no error. Each document
' has its own error list, which is copied into eRscMaster on failure, so one bad document does not
' stop the rest.
Imports SmartAccLibrary
Imports System.Text

Public Class SyncPOSCashBankIn : Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Every error is copied into eRscMaster, and the final log entry reports whether any document
    ''' failed.
    ''' </summary>
    Public Overloads Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Cash Bank In Upload", SyncProcessBatchID))

        ' Every uploaded header is sent with this location, not the location stored in the local
        ' row.
        Dim strServerLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' The header rows are stored in the inherited dtServerData and drive both the loop and the
        ' progress bar maximum.
        Dim oClientCmd1 As New SmartSQLClientCommand("Exec pfSyncAcPOSCashBankInMSelect")
        dtServerData = oClientCmd1.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each drClientData As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A new list per document keeps the success check below limited to this document's own
            ' errors.
            Dim eRscSQL As New SmartAccErrMsgList
            Try
            ' Holds the generated statements for one document. Nothing is sent until the whole
            ' script has been built, so a conversion failure on any header or detail value sends
            ' nothing for that document.
            Dim sSQL As New StringBuilder

            ' Passed with GenerateScript(False), so the command only contributes script text here.
            Dim oClientCmd2 As New SmartCommand("Exec pfSyncAcPOSCashBankInMInsert @DocumentNo#s, @BusinessDate#d, @AcLocationID#s, @AcTerminalID#s, @AcPersonalID#s, @CashAmountUpdateDate#d, @CashAmountUpdateDateTime#t, @Status#s, @AcPersonalIDClosedBy#s, @ClosedDate#t, @IsSync#s, @CashAmount#n, @TotalBankInAmount#n, @TotalPettyCashAmount#n, @TotalOtherAmount#n, @TotalLooseChangeAmount#n, @TotalReconAmount#n, @OutstandingAmount#n, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
            With oClientCmd2
                .SetParameter("DocumentNo", drClientData("DocumentNo").ToString)
                ' A NULL date or amount makes Convert throw here; the Catch below records it and
                ' the upload moves on to the next document.
                .SetParameter("BusinessDate", Convert.ToDateTime(drClientData("BusinessDate")))
                .SetParameter("AcLocationID", strServerLocationID)
                .SetParameter("AcTerminalID", drClientData("AcTerminalID").ToString)
                .SetParameter("AcPersonalID", drClientData("AcPersonalID").ToString)
                .SetParameter("CashAmountUpdateDate", Convert.ToDateTime(drClientData("CashAmountUpdateDate")))
                .SetParameter("CashAmountUpdateDateTime", Convert.ToDateTime(drClientData("CashAmountUpdateDateTime")))
                .SetParameter("Status", drClientData("Status").ToString)
                .SetParameter("AcPersonalIDClosedBy", drClientData("AcPersonalIDClosedBy").ToString)
                .SetParameter("ClosedDate", Convert.ToDateTime(drClientData("ClosedDate")))
                .SetParameter("IsSync", drClientData("IsSync").ToString)
                ' Each amount goes through Decimal and then Double. For example, a stored 12.50 is
                ' sent as 12.5.
                .SetParameter("CashAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("CashAmount"))))
                .SetParameter("TotalBankInAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("TotalBankInAmount"))))
                .SetParameter("TotalPettyCashAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("TotalPettyCashAmount"))))
                .SetParameter("TotalOtherAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("TotalOtherAmount"))))
                .SetParameter("TotalLooseChangeAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("TotalLooseChangeAmount"))))
                .SetParameter("TotalReconAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("TotalReconAmount"))))
                .SetParameter("OutstandingAmount", Convert.ToDouble(Convert.ToDecimal(drClientData("OutstandingAmount"))))
                .SetParameter("CreateBy", drClientData("CreateBy").ToString)
                .SetParameter("CreateDate", Convert.ToDateTime(drClientData("CreateDate")))
                .SetParameter("EditBy", drClientData("EditBy").ToString)
                .SetParameter("EditDate", Convert.ToDateTime(drClientData("EditDate")))
                .SetParameter("Stamp", Convert.ToInt32(drClientData("Stamp")))
            End With
            ' Appends the header insert as the first statement of the script.
            sSQL.AppendLine(oClientCmd2.GenerateScript(False))

            ' Reads this document's detail lines by DocumentNo. This call passes no error list, so
            ' a failure here surfaces as an exception and is caught below.
            Dim oClientCmd3 As New SmartSQLClientCommand("Exec pfSyncAcPOSCashBankInDSelectByKey @DocumentNo#s")
            oClientCmd3.SetParameter("DocumentNo", drClientData("DocumentNo").ToString)
            Dim dtClientDetail As DataTable = oClientCmd3.ExecuteDataTable

            ' Adds one insert per detail line. For example, a document with 3 detail lines yields
            ' a 5-statement script: header, 3 details, then the posting call.
            For Each drClientDetail As DataRow In dtClientDetail.Rows
                Dim oClientCmd4 As New SmartCommand("Exec pfSyncAcPOSCashBankInDInsert @AcPOSCashBankInDID#s, @DocumentNo#s, @ItemNo#n, @ActionDate#t, @AcPersonalID#s, @BankInAmount#n, @BankInRemark#s, @PettyCashAmount#n, @PettyCashRemark#s, @OtherAmount#n, @OtherRemark#s, @LooseChangeAmount#n, @BeginTime#t, @EndTime#t, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                With oClientCmd4
                    .SetParameter("AcPOSCashBankInDID", drClientDetail("AcPOSCashBankInDID").ToString)
                    .SetParameter("DocumentNo", drClientDetail("DocumentNo").ToString)
                    .SetParameter("ItemNo", Convert.ToInt32(drClientDetail("ItemNo")))
                    .SetParameter("ActionDate", Convert.ToDateTime(drClientDetail("ActionDate")))
                    .SetParameter("AcPersonalID", drClientDetail("AcPersonalID").ToString)
                    .SetParameter("BankInAmount", Convert.ToDouble(Convert.ToDecimal(drClientDetail("BankInAmount"))))
                    .SetParameter("BankInRemark", drClientDetail("BankInRemark").ToString)
                    .SetParameter("PettyCashAmount", Convert.ToDouble(Convert.ToDecimal(drClientDetail("PettyCashAmount"))))
                    .SetParameter("PettyCashRemark", drClientDetail("PettyCashRemark").ToString)
                    .SetParameter("OtherAmount", Convert.ToDouble(Convert.ToDecimal(drClientDetail("OtherAmount"))))
                    .SetParameter("OtherRemark", drClientDetail("OtherRemark").ToString)
                    .SetParameter("LooseChangeAmount", Convert.ToDouble(Convert.ToDecimal(drClientDetail("LooseChangeAmount"))))
                    .SetParameter("BeginTime", Convert.ToDateTime(drClientDetail("BeginTime")))
                    .SetParameter("EndTime", Convert.ToDateTime(drClientDetail("EndTime")))
                    .SetParameter("CreateBy", drClientDetail("CreateBy").ToString)
                    .SetParameter("CreateDate", Convert.ToDateTime(drClientDetail("CreateDate")))
                    .SetParameter("EditBy", drClientDetail("EditBy").ToString)
                    .SetParameter("EditDate", Convert.ToDateTime(drClientDetail("EditDate")))
                    .SetParameter("Stamp", Convert.ToInt32(drClientDetail("Stamp")))
                End With
                sSQL.AppendLine(oClientCmd4.GenerateScript(False))
            Next

            ' The posting call is appended last, so within the batch it runs after the header and
            ' all detail inserts.
            Dim oClientCmd5 As New SmartCommand("EXEC pfPostCARPOSCashBankIn @DocumentNo#s")
            oClientCmd5.SetParameter("DocumentNo", drClientData("DocumentNo").ToString)
            sSQL.AppendLine(oClientCmd5.GenerateScript(False))

                ' Runs the whole script in a single call, with errors going to this document's
                ' list.
                Dim oClientCmd6 As New SmartCommand(sSQL.ToString)
                oClientCmd6.ExecuteNonQueryCommand(eRscSQL)

                ' Errors are checked per document, so a failed document does not stop later
                ' documents from being marked synced in this run.
                If eRscSQL.Count = 0 Then
                    ' Marks the document as synced through a stored procedure, only after its
                    ' batch reported no error.
                    Using ocmd As New SqlClient.SqlCommand
                        ocmd.CommandType = CommandType.StoredProcedure
                        ocmd.CommandText = "pfSyncAcPOSCashBankInMUpdateSync"

                        ocmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drClientData("DocumentNo")

                        ' .Result blocks until the update finishes, and its error list replaces
                        ' eRscSQL. Only errors from this step are then copied.
                        eRscSQL = SmartSQLClient.Instance.ExecuteNonQueryAsync(ocmd).Result

                        If eRscSQL.Count > 0 Then
                            eRscMaster.Add(eRscSQL.Text)
                        End If
                    End Using
                Else
                    eRscMaster.Add(eRscSQL.Text)
                End If
            Catch ex As Exception
                eRscSQL.Add(ex.ToString)
                eRscMaster.Add(eRscSQL.Text)
            End Try
        Next

        ' The end entry carries the accumulated errors from all documents when any were recorded.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS Cash Bank In Upload", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS Cash Bank In Upload", SyncProcessBatchID))
        End If
    End Sub

End Class
