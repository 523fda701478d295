' Uploads POS cash bank-in documents. Each master row returned by pfSyncAcPOSCashBankInMSelect
' becomes one script, built in this order: its master insert, one insert per detail row from
' pfSyncAcPOSCashBankInDSelectByKey, and a pfPostCARPOSCashBankIn call. The script then runs as a
' single command. A document is marked through pfSyncAcPOSCashBankInMUpdateSync only if its script
' added no errors. Errors collect in the eRscMaster list passed by reference; a failing document
' is recorded there and the loop moves on. Start and end are written to the file log under
' SyncProcessBatchID.
Option Explicit On

Imports SmartAccLibrary
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.SDK

Public Class SyncPOSCashBankIn
    Inherits SmartSync

    ''' <summary>
    ''' Stores DownloadAll in the inherited IsFreshDownloadAll flag.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' eRscMaster is only appended to here, so errors already in it when the call starts stay in it
    ''' and show up in the end log. The progress bar is set through the InvokeIfRequired helpers,
    ''' one step per document.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        Dim drData As DataRow

        SmartFileLogger.Instance.WriteToLog("Start", $"{"POS Cash Bank In Upload"} ({SyncProcessBatchID})")

        ' Every master insert uses this counter location instead of a location taken from the row.
        Dim AcLocationID = SmartSQLClient.Instance().GetPOSCounterUpload()

        Dim sCMD = New SmartSQLClientCommand("Exec pfSyncAcPOSCashBankInMSelect")
        ' dtServerData is an inherited field, so after the run it still holds the master rows read
        ' here.
        dtServerData = sCMD.ExecuteDataTable(eRscMaster)


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the document count. With 3 documents the position steps 1, 2, 3, and
        ' the bar is full after the last one whether or not any document failed.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each drData In dtServerData.Rows

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the window repaint and take input between documents, since the whole
            ' loop runs on the calling thread.
            Application.DoEvents()

            ' A new list is made for each document, so sync-mark errors or exception text from one
            ' document are not reported again for the next.
            Dim eSyncMReturnData As New SmartAccErrMsgList

            Try
            ' The builder holds the master insert, the detail inserts and the post call as lines
            ' of one script, so they reach the database in that order in one execution.
            Dim sb As New System.Text.StringBuilder
            Dim cmd As SmartCommand = Nothing

            ' Convert.ToDateTime, ToDecimal and ToInt32 throw on DBNull. These calls sit inside
            ' the Try, so a null date or amount is logged and the run moves on to the next
            ' document. ToString turns a null text column into an empty string.
            cmd = New SmartCommand("Exec pfSyncAcPOSCashBankInMInsert @DocumentNo#s, @BusinessDate#d, @AcLocationID#s, @AcTerminalID#s, @AcPersonalID#s, @CashAmountUpdateDate#d, @CashAmountUpdateDateTime#t, @Status#s, @AcPersonalIDClosedBy#s, @ClosedDate#t, @IsSync#s, @CashAmount#n, @TotalBankInAmount#n, @TotalPettyCashAmount#n, @TotalOtherAmount#n, @TotalLooseChangeAmount#n, @TotalReconAmount#n, @OutstandingAmount#n, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
            cmd.SetParameter("DocumentNo", drData("DocumentNo").ToString)
            cmd.SetParameter("BusinessDate", Convert.ToDateTime(drData("BusinessDate")))
            cmd.SetParameter("AcLocationID", AcLocationID)
            cmd.SetParameter("AcTerminalID", drData("AcTerminalID").ToString)
            cmd.SetParameter("AcPersonalID", drData("AcPersonalID").ToString)
            cmd.SetParameter("CashAmountUpdateDate", Convert.ToDateTime(drData("CashAmountUpdateDate")))
            cmd.SetParameter("CashAmountUpdateDateTime", Convert.ToDateTime(drData("CashAmountUpdateDateTime")))
            cmd.SetParameter("Status", drData("Status").ToString)
            cmd.SetParameter("AcPersonalIDClosedBy", drData("AcPersonalIDClosedBy").ToString)
            cmd.SetParameter("ClosedDate", Convert.ToDateTime(drData("ClosedDate")))
            cmd.SetParameter("IsSync", drData("IsSync").ToString)
            cmd.SetParameter("CashAmount", Convert.ToDecimal(drData("CashAmount")))
            cmd.SetParameter("TotalBankInAmount", Convert.ToDecimal(drData("TotalBankInAmount")))
            cmd.SetParameter("TotalPettyCashAmount", Convert.ToDecimal(drData("TotalPettyCashAmount")))
            cmd.SetParameter("TotalOtherAmount", Convert.ToDecimal(drData("TotalOtherAmount")))
            cmd.SetParameter("TotalLooseChangeAmount", Convert.ToDecimal(drData("TotalLooseChangeAmount")))
            cmd.SetParameter("TotalReconAmount", Convert.ToDecimal(drData("TotalReconAmount")))
            cmd.SetParameter("OutstandingAmount", Convert.ToDecimal(drData("OutstandingAmount")))
            cmd.SetParameter("CreateBy", drData("CreateBy").ToString)
            cmd.SetParameter("CreateDate", Convert.ToDateTime(drData("CreateDate")))
            cmd.SetParameter("EditBy", drData("EditBy").ToString)
            cmd.SetParameter("EditDate", Convert.ToDateTime(drData("EditDate")))
            cmd.SetParameter("Stamp", Convert.ToInt32(drData("Stamp")))
            sb.AppendLine(cmd.GenerateScript)

            ' Detail rows are fetched by the same DocumentNo. A document with no details still
            ' gets its master insert and post call.
            Dim sCMDData = New SmartSQLClientCommand("Exec pfSyncAcPOSCashBankInDSelectByKey @DocumentNo#s")
            sCMDData.SetParameter("DocumentNo", drData("DocumentNo").ToString)
            Dim dtDData = sCMDData.ExecuteDataTable()
            For Each drDData As DataRow In dtDData.Rows
                Dim cmdDetail As SmartCommand = New SmartCommand("Exec pfSyncAcPOSCashBankInDInsert @AcPOSCashBankInDID#s, @DocumentNo#s, @ItemNo#n, @ActionDate#t, @AcPersonalID#s, @BankInAmount#n, @BankInRemark#s, @PettyCashAmount#n, @PettyCashRemark#s, @OtherAmount#n, @OtherRemark#s, @LooseChangeAmount#n, @BeginTime#t, @EndTime#t, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                cmdDetail.SetParameter("AcPOSCashBankInDID", drDData("AcPOSCashBankInDID").ToString)
                cmdDetail.SetParameter("DocumentNo", drDData("DocumentNo").ToString)
                cmdDetail.SetParameter("ItemNo", Convert.ToInt32(drDData("ItemNo")))
                cmdDetail.SetParameter("ActionDate", Convert.ToDateTime(drDData("ActionDate")))
                cmdDetail.SetParameter("AcPersonalID", drDData("AcPersonalID").ToString)
                cmdDetail.SetParameter("BankInAmount", Convert.ToDecimal(drDData("BankInAmount")))
                cmdDetail.SetParameter("BankInRemark", drDData("BankInRemark").ToString)
                cmdDetail.SetParameter("PettyCashAmount", Convert.ToDecimal(drDData("PettyCashAmount")))
                cmdDetail.SetParameter("PettyCashRemark", drDData("PettyCashRemark").ToString)
                cmdDetail.SetParameter("OtherAmount", Convert.ToDecimal(drDData("OtherAmount")))
                cmdDetail.SetParameter("OtherRemark", drDData("OtherRemark").ToString)
                cmdDetail.SetParameter("LooseChangeAmount", Convert.ToDecimal(drDData("LooseChangeAmount")))
                cmdDetail.SetParameter("BeginTime", Convert.ToDateTime(drDData("BeginTime")))
                cmdDetail.SetParameter("EndTime", Convert.ToDateTime(drDData("EndTime")))
                cmdDetail.SetParameter("CreateBy", drDData("CreateBy").ToString)
                cmdDetail.SetParameter("CreateDate", Convert.ToDateTime(drDData("CreateDate")))
                cmdDetail.SetParameter("EditBy", drDData("EditBy").ToString)
                cmdDetail.SetParameter("EditDate", Convert.ToDateTime(drDData("EditDate")))
                cmdDetail.SetParameter("Stamp", Convert.ToInt32(drDData("Stamp")))
                sb.AppendLine(cmdDetail.GenerateScript())
            Next

            ' The post call is appended last, so in the script it follows this document's master
            ' and detail inserts.
            Dim cmdPost As SmartCommand
            cmdPost = New SmartCommand("EXEC pfPostCARPOSCashBankIn @DocumentNo#s")
            cmdPost.SetParameter("DocumentNo", drData("DocumentNo").ToString)
            sb.AppendLine(cmdPost.GenerateScript())

                Dim cmdRun As New SmartCommand(sb.ToString)
                ' Example: if the list holds 2 errors before the run and still 2 after it, the
                ' sync mark goes ahead. If it holds 3, the mark is skipped and the document stays
                ' unmarked.
                Dim iErrCountBefore As Integer = eRscMaster.Count
                cmdRun.ExecuteNonQueryCommand(eRscMaster)

                ' eRscMaster is shared by the whole run, including the initial select, so only
                ' errors added by this document's script hold back its sync mark.
                If eRscMaster.Count = iErrCountBefore Then
                    Using sqlComm As New SqlClient.SqlCommand With {
                        .CommandType = CommandType.StoredProcedure,
                        .CommandText = "pfSyncAcPOSCashBankInMUpdateSync"}

                        ' DocumentNo is passed as the raw column value here, unlike the ToString
                        ' used when the script was built.
                        sqlComm.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drData("DocumentNo")

                        ' .Result waits for the asynchronous call, so the mark is done before the
                        ' next document starts. Any errors it returns are added as one text entry.
                        eSyncMReturnData = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlComm).Result

                        If eSyncMReturnData.Count > 0 Then
                            eRscMaster.Add(eSyncMReturnData.Text)
                        End If
                    End Using

                End If
            Catch ex As Exception
                ' An exception from conversion, script building, execution or the sync mark lands
                ' here. Its text goes into the shared list as one entry, and the loop continues
                ' with the next document.
                eSyncMReturnData.Add(ex.ToString)
                eRscMaster.Add(eSyncMReturnData.Text)
            End Try

        Next

        ' The end entry carries the full error text whenever the list is not empty, including
        ' errors that were in it before this call.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Cash Bank In Upload"} ({SyncProcessBatchID})")
        Else
            SmartFileLogger.Instance.WriteToLog($"End", $"{"POS Cash Bank In Upload"} ({SyncProcessBatchID})")
        End If
    End Sub

End Class
