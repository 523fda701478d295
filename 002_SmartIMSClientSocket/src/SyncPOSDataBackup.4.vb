' Copies locally selected transaction rows of five AcCSM tables to server stored procedures one
' row at a time, and marks each row the server accepted as backed up in the local table. Each
' method runs the same steps: a local select procedure, a stop if errors exist, sizing the
' progress bar, and reading the server procedure's parameter list. Then, for each row, it builds
' the Exec text, fills parameters from matching columns plus fixed sync values, runs the generated
' script, and on success stamps IsBackupSync and BackupSyncDate locally. The methods share the
' ByRef erscMaster list and the class members AcClientSocketID, FAcLocationID and FAcTerminalID.
' Each method exits at its start if erscMaster already holds messages, so the order of calls
' decides which tables are skipped after a failure.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract.Linq
Imports DevExpress.Utils.Win
Imports RemObjects.SDK
Imports System.Text
Imports Newtonsoft.Json
Imports AACE.FTReader
Imports Atp.FileSystem
Imports Atp.Ftp

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync
#Region "DoBackupAcCSMTrx"


#Region ""

    ''' <summary>
    ''' Sends every row from pfSyncBackupAcCSMCouponAwardSelect to
    ''' pfSyncPOS_AcCSMCouponAwardAddNewUpdateExists. After each row the server call accepts, it
    ''' flags the local AcCSMCouponAward row matched by DocumentNo and ItemNo. It returns nothing,
    ''' and every failure is appended to erscMaster.
    ''' </summary>
    Private Sub DoBackup_AcCSMCouponAward(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                                            lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMCouponAward..."))
        ' Errors from the local select go into zErr and are passed on to erscMaster below.
        Dim zErr As New SmartAccErrMsgList
        Dim zSQLCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMCouponAwardSelect ")
        ' The select runs before erscMaster is checked below, so it still executes when an earlier
        ' step has failed; its rows are then dropped by that exit.
        Dim M_BCU_TBL As DataTable = zSQLCmd.ExecuteDataTable(zErr)
        Dim zRPos As Integer
        Dim zRCnt As Integer
        Dim zServerDt As DataTable
        Dim zServerRow As DataRow

        ' A message left by any earlier step that shares this list skips the whole table,
        ' including the progress bar reset.
        If erscMaster.Count > 0 Then
            Exit Sub
        End If

        If zErr.Count > 0 Then
            erscMaster.Add(zErr.Text)
            Exit Sub
        End If

        ' The bar is reset and sized before the zero-row test, so an empty result leaves it at 0
        ' with a maximum of 0.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, M_BCU_TBL.Rows.Count)

        zRPos = 0
        zRCnt = M_BCU_TBL.Rows.Count

        ' With no rows the method returns before asking the server for parameters, so an empty
        ' table costs no server round-trip.
        If zRCnt = 0 Then
            Exit Sub
        End If

        'Retrieve Server table schema.
        zServerDt = GetServerStoredProcParameters("pfSyncPOS_AcCSMCouponAwardAddNewUpdateExists", erscMaster)
        ' GetServerStoredProcParameters writes into erscMaster itself. The list was empty when the
        ' method began, so any message here comes from that lookup.
        If erscMaster.Count > 0 Then Exit Sub

        ' A failing row adds its message to erscMaster, but the loop goes on to the next row, so
        ' one bad row does not stop the rest.
        For Each zRow As DataRow In M_BCU_TBL.Rows
            zRPos = zRPos + 1
            ' The position is read straight from the control and raised by one per row, so after
            ' the last row it equals zRCnt, the maximum set above.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMCouponAward [{0}/{1}]...", zRPos.ToString, zRCnt.ToString))
            ' This lets the form repaint the bar and label between rows, because the loop runs on
            ' the calling thread.
            Application.DoEvents()

            Dim zTSBCmd As New StringBuilder

            With zTSBCmd
                .AppendLine("Exec pfSyncPOS_AcCSMCouponAwardAddNewUpdateExists ")
                Dim zJ As Integer = 1
                ' Placeholders are joined in ORDINAL_POSITION order, and zJ only marks the first
                ' so it gets no leading comma; values P1, P2 and P3 give "P1,P2,P3". The text
                ' depends only on zServerDt, so it is the same for every row.
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    If zJ = 1 Then
                        .Append(String.Format("{0}", zServerRow("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", zServerRow("SmartCommandParam").ToString()))
                    End If
                    zJ = zJ + 1
                Next
            End With
            Dim zUpdateScript As New StringBuilder
            Dim zSmartCmd As New SmartCommand(zTSBCmd.ToString)
            With zSmartCmd
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    Dim zColName As String = zServerRow("PARAMETER_NAME_ONLY").ToString

                    ' Only server parameters whose PARAMETER_NAME_ONLY names a column of the local
                    ' result are filled from the row. IndexOf returns -1 for a missing column, so
                    ' those parameters are left to the fixed values below or not set here at all.
                    If zRow.Table.Columns.IndexOf(zServerRow("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(zColName, zRow(zColName))
                    End If
                Next

                ' These values are set after the column loop for every row. Today() carries the
                ' date with a zero time, while Now() carries the full current time.
                .SetParameter("SyncPOSDate", Today())
                .SetParameter("SyncPOSDateTime", Now())

                ' Identifies the sending socket, location and terminal from class members that are
                ' shared by all five methods.
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                ' The server copy is written already flagged as backed up, with the client's
                ' current time.
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now())

                ' SetParameter and GenerateScript run outside the Try below, so an exception here
                ' leaves the method at once and propagates to the caller instead of being listed.
                ' zUpdateScript is created per row and holds only this row's script.
                zUpdateScript.AppendLine(.GenerateScript(False))

                Dim zErrSub1 As New SmartAccErrMsgList
                Try
                    Dim zExeCmd As New SmartCommand(zUpdateScript.ToString)
                    ' Failures of the script are reported through zErrSub1 rather than thrown,
                    ' which is why the list count decides whether the local row is flagged.
                    zExeCmd.ExecuteNonQueryCommand(zErrSub1)
                    If zErrSub1.Count > 0 Then erscMaster.Add(zErrSub1.Text)
                    ' This tests this row's list only, so an error from an earlier row does not
                    ' stop later rows from being marked locally.
                    If zErrSub1.Count = 0 Then
                        ' The local flag is a separate parameterised UPDATE, disposed by the Using
                        ' block once it has run.
                        Dim zCmd As New System.Data.SqlClient.SqlCommand
                        zCmd.CommandType = CommandType.Text
                        zCmd.CommandText = "UPDATE AcCSMCouponAward SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND ItemNo = @ItemNo "

                        Using zCmd
                            ' ToString turns DBNull into an empty string. Convert.ToInt32 on a
                            ' DBNull ItemNo throws InvalidCastException, which the Catch below
                            ' records.
                            zCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = zRow("DocumentNo").ToString
                            zCmd.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(zRow("ItemNo"))
                            ' Result blocks until the asynchronous update finishes. The returned
                            ' list replaces zErrSub1, which was empty at this point, so no earlier
                            ' message is lost.
                            zErrSub1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(zCmd).Result
                            If zErrSub1.Count > 0 Then
                                erscMaster.Add(zErrSub1.Text)
                            End If
                        End Using
                    End If 'No Error
                Catch ex As Exception
                    ' ex.ToString includes the type, message and stack trace. A failure while
                    ' waiting on Result arrives here wrapped in an AggregateException.
                    zErrSub1.Add(ex.ToString)
                    erscMaster.Add(zErrSub1.Text)
                End Try
            End With
        Next
    End Sub

#End Region
#Region ""

    ''' <summary>
    ''' Same steps as the coupon award backup, using the AcCSMFullTaxInv select and save procedures;
    ''' the local row is matched by DocumentNo alone.
    ''' </summary>
    Private Sub DoBackup_AcCSMFullTaxInv(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                                            lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMFullTaxInv..."))
        Dim zErr As New SmartAccErrMsgList
        Dim zSQLCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMFullTaxInvSelect ")
        ' As above, this select runs before the erscMaster check, and its rows are discarded if an
        ' earlier step already failed.
        Dim M_BCU_TBL As DataTable = zSQLCmd.ExecuteDataTable(zErr)
        Dim zRPos As Integer
        Dim zRCnt As Integer
        Dim zServerDt As DataTable
        Dim zServerRow As DataRow

        ' Any message from an earlier step skips this table entirely.
        If erscMaster.Count > 0 Then
            Exit Sub
        End If

        If zErr.Count > 0 Then
            erscMaster.Add(zErr.Text)
            Exit Sub
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, M_BCU_TBL.Rows.Count)

        zRPos = 0
        zRCnt = M_BCU_TBL.Rows.Count

        ' An empty result returns here, after the bar was reset to 0 of 0 and before any server
        ' call.
        If zRCnt = 0 Then
            Exit Sub
        End If

        'Retrieve Server table schema.
        zServerDt = GetServerStoredProcParameters("pfSyncPOS_AcCSMFullTaxInvAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' Each row is sent and flagged on its own, so rows processed before a failure stay flagged
        ' and later rows are still tried.
        For Each zRow As DataRow In M_BCU_TBL.Rows
            zRPos = zRPos + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMFullTaxInv [{0}/{1}]...", zRPos.ToString, zRCnt.ToString))
            Application.DoEvents()

            Dim zTSBCmd As New StringBuilder

            With zTSBCmd
                .AppendLine("Exec pfSyncPOS_AcCSMFullTaxInvAddNewUpdateExists ")
                Dim zJ As Integer = 1
                ' The same placeholder list is built again for every row from the server parameter
                ' order, as in the coupon award method.
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    If zJ = 1 Then
                        .Append(String.Format("{0}", zServerRow("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", zServerRow("SmartCommandParam").ToString()))
                    End If
                    zJ = zJ + 1
                Next
            End With
            Dim zUpdateScript As New StringBuilder
            Dim zSmartCmd As New SmartCommand(zTSBCmd.ToString)
            With zSmartCmd
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    Dim zColName As String = zServerRow("PARAMETER_NAME_ONLY").ToString

                    ' Columns absent from the local result leave the matching server parameter
                    ' unset by this loop.
                    If zRow.Table.Columns.IndexOf(zServerRow("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(zColName, zRow(zColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today())
                .SetParameter("SyncPOSDateTime", Now())

                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now())

                ' Script generation sits outside the Try, so an exception here ends this method
                ' rather than being added to erscMaster.
                zUpdateScript.AppendLine(.GenerateScript(False))

                Dim zErrSub1 As New SmartAccErrMsgList
                Try
                    Dim zExeCmd As New SmartCommand(zUpdateScript.ToString)
                    zExeCmd.ExecuteNonQueryCommand(zErrSub1)
                    If zErrSub1.Count > 0 Then erscMaster.Add(zErrSub1.Text)
                    ' This tests this row's list only, as above.
                    If zErrSub1.Count = 0 Then
                        Dim zCmd As New System.Data.SqlClient.SqlCommand
                        zCmd.CommandType = CommandType.Text
                        ' The WHERE clause matches on DocumentNo only, so every local row sharing
                        ' that DocumentNo is flagged by one update.
                        zCmd.CommandText = "UPDATE AcCSMFullTaxInv SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "

                        Using zCmd
                            zCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = zRow("DocumentNo").ToString
                            ' Blocks on the asynchronous call; a message in the returned list is
                            ' copied to erscMaster, and the loop still continues.
                            zErrSub1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(zCmd).Result
                            If zErrSub1.Count > 0 Then
                                erscMaster.Add(zErrSub1.Text)
                            End If
                        End Using
                    End If 'No Error
                Catch ex As Exception
                    zErrSub1.Add(ex.ToString)
                    erscMaster.Add(zErrSub1.Text)
                End Try
            End With
        Next
    End Sub

#End Region
#Region ""

    ''' <summary>
    ''' Same steps for AcCSMInCardPrePaidTrx, through pfSyncBackupAcCSMInCardPrePaidTrxSelect and
    ''' pfSyncPOS_AcCSMInCardPrePaidTrxAddNewUpdateExists; local rows are matched by DocumentNo.
    ''' </summary>
    Private Sub DoBackup_AcCSMInCardPrePaidTrx(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                                            lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardPrePaidTrx..."))
        Dim zErr As New SmartAccErrMsgList
        Dim zSQLCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMInCardPrePaidTrxSelect ")
        Dim M_BCU_TBL As DataTable = zSQLCmd.ExecuteDataTable(zErr)
        Dim zRPos As Integer
        Dim zRCnt As Integer
        Dim zServerDt As DataTable
        Dim zServerRow As DataRow

        ' Returns without touching the bar or the server if an earlier step left a message.
        If erscMaster.Count > 0 Then
            Exit Sub
        End If

        If zErr.Count > 0 Then
            erscMaster.Add(zErr.Text)
            Exit Sub
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, M_BCU_TBL.Rows.Count)

        zRPos = 0
        zRCnt = M_BCU_TBL.Rows.Count

        ' No selected rows means no server parameter lookup and no updates.
        If zRCnt = 0 Then
            Exit Sub
        End If

        'Retrieve Server table schema.
        zServerDt = GetServerStoredProcParameters("pfSyncPOS_AcCSMInCardPrePaidTrxAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' Row failures are collected in erscMaster while the loop carries on to the remaining
        ' rows.
        For Each zRow As DataRow In M_BCU_TBL.Rows
            zRPos = zRPos + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardPrePaidTrx [{0}/{1}]...", zRPos.ToString, zRCnt.ToString))
            Application.DoEvents()

            Dim zTSBCmd As New StringBuilder

            With zTSBCmd
                .AppendLine("Exec pfSyncPOS_AcCSMInCardPrePaidTrxAddNewUpdateExists ")
                Dim zJ As Integer = 1
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    If zJ = 1 Then
                        .Append(String.Format("{0}", zServerRow("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", zServerRow("SmartCommandParam").ToString()))
                    End If
                    zJ = zJ + 1
                Next
            End With
            Dim zUpdateScript As New StringBuilder
            Dim zSmartCmd As New SmartCommand(zTSBCmd.ToString)
            With zSmartCmd
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    Dim zColName As String = zServerRow("PARAMETER_NAME_ONLY").ToString

                    ' Only parameters with a same-named column receive row values; the sync and
                    ' backup values that follow are set for every row.
                    If zRow.Table.Columns.IndexOf(zServerRow("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(zColName, zRow(zColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today())
                .SetParameter("SyncPOSDateTime", Now())

                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now())

                ' The generated script carries the Exec text with this row's values, and it is run
                ' inside the Try below.
                zUpdateScript.AppendLine(.GenerateScript(False))

                Dim zErrSub1 As New SmartAccErrMsgList
                Try
                    Dim zExeCmd As New SmartCommand(zUpdateScript.ToString)
                    zExeCmd.ExecuteNonQueryCommand(zErrSub1)
                    If zErrSub1.Count > 0 Then erscMaster.Add(zErrSub1.Text)
                    ' This tests this row's list only, as above.
                    If zErrSub1.Count = 0 Then
                        Dim zCmd As New System.Data.SqlClient.SqlCommand
                        zCmd.CommandType = CommandType.Text
                        ' Matching on DocumentNo alone flags all local rows with that DocumentNo,
                        ' including any the server call did not receive.
                        zCmd.CommandText = "UPDATE AcCSMInCardPrePaidTrx SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "

                        Using zCmd
                            zCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = zRow("DocumentNo").ToString
                            ' A failure in this local update is listed, but the server copy
                            ' written just before it remains.
                            zErrSub1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(zCmd).Result
                            If zErrSub1.Count > 0 Then
                                erscMaster.Add(zErrSub1.Text)
                            End If
                        End Using
                    End If 'No Error
                Catch ex As Exception
                    zErrSub1.Add(ex.ToString)
                    erscMaster.Add(zErrSub1.Text)
                End Try
            End With
        Next
    End Sub

#End Region
#Region ""

    ''' <summary>
    ''' Same steps for AcCSMInCardStampTrx. The local row is matched by DocumentNo together with
    ''' AcIncardStampId, both passed as strings.
    ''' </summary>
    Private Sub DoBackup_AcCSMInCardStampTrx(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                                            lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardStampTrx..."))
        Dim zErr As New SmartAccErrMsgList
        Dim zSQLCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMInCardStampTrxSelect ")
        ' The select runs first and is discarded if erscMaster already holds a message.
        Dim M_BCU_TBL As DataTable = zSQLCmd.ExecuteDataTable(zErr)
        Dim zRPos As Integer
        Dim zRCnt As Integer
        Dim zServerDt As DataTable
        Dim zServerRow As DataRow

        If erscMaster.Count > 0 Then
            Exit Sub
        End If

        If zErr.Count > 0 Then
            erscMaster.Add(zErr.Text)
            Exit Sub
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, M_BCU_TBL.Rows.Count)

        zRPos = 0
        zRCnt = M_BCU_TBL.Rows.Count

        ' Returns before the server parameter lookup when there is nothing to send.
        If zRCnt = 0 Then
            Exit Sub
        End If

        'Retrieve Server table schema.
        zServerDt = GetServerStoredProcParameters("pfSyncPOS_AcCSMInCardStampTrxAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' One server call and one local update run per row, and a failure in either is listed
        ' without stopping the loop.
        For Each zRow As DataRow In M_BCU_TBL.Rows
            zRPos = zRPos + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardStampTrx [{0}/{1}]...", zRPos.ToString, zRCnt.ToString))
            Application.DoEvents()

            Dim zTSBCmd As New StringBuilder

            With zTSBCmd
                .AppendLine("Exec pfSyncPOS_AcCSMInCardStampTrxAddNewUpdateExists ")
                Dim zJ As Integer = 1
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    If zJ = 1 Then
                        .Append(String.Format("{0}", zServerRow("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", zServerRow("SmartCommandParam").ToString()))
                    End If
                    zJ = zJ + 1
                Next
            End With
            Dim zUpdateScript As New StringBuilder
            Dim zSmartCmd As New SmartCommand(zTSBCmd.ToString)
            With zSmartCmd
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    Dim zColName As String = zServerRow("PARAMETER_NAME_ONLY").ToString

                    If zRow.Table.Columns.IndexOf(zServerRow("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        ' The value is taken as stored in the row, DBNull included, and passed to
                        ' SetParameter unchanged.
                        .SetParameter(zColName, zRow(zColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today())
                .SetParameter("SyncPOSDateTime", Now())

                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now())

                ' Exceptions from generating the script are not caught here and end the method.
                zUpdateScript.AppendLine(.GenerateScript(False))

                Dim zErrSub1 As New SmartAccErrMsgList
                Try
                    Dim zExeCmd As New SmartCommand(zUpdateScript.ToString)
                    zExeCmd.ExecuteNonQueryCommand(zErrSub1)
                    If zErrSub1.Count > 0 Then erscMaster.Add(zErrSub1.Text)
                    ' This tests this row's list only, as above.
                    If zErrSub1.Count = 0 Then
                        Dim zCmd As New System.Data.SqlClient.SqlCommand
                        zCmd.CommandType = CommandType.Text
                        ' Both key columns must match for the row to be flagged.
                        zCmd.CommandText = "UPDATE AcCSMInCardStampTrx SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND AcIncardStampId = @AcIncardStampId "

                        Using zCmd
                            zCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = zRow("DocumentNo").ToString
                            ' AcIncardStampId is sent as NVarChar from ToString, so a DBNull value
                            ' is compared as an empty string.
                            zCmd.Parameters.Add("@AcIncardStampId", SqlDbType.NVarChar).Value = zRow("AcIncardStampId").ToString
                            zErrSub1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(zCmd).Result
                            If zErrSub1.Count > 0 Then
                                erscMaster.Add(zErrSub1.Text)
                            End If
                        End Using
                    End If 'No Error
                Catch ex As Exception
                    zErrSub1.Add(ex.ToString)
                    erscMaster.Add(zErrSub1.Text)
                End Try
            End With
        Next
    End Sub

#End Region
#Region ""

    ''' <summary>
    ''' Same steps for AcCSMPaymentSettle. The local row is matched on four columns: DocumentNo,
    ''' AcPaymentCode, CardNo and TransactionDate.
    ''' </summary>
    Private Sub DoBackup_AcCSMPaymentSettle(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                                            lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMPaymentSettle..."))
        Dim zErr As New SmartAccErrMsgList
        Dim zSQLCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMPaymentSettleSelect ")
        ' As in the other methods, the select runs before the erscMaster check.
        Dim M_BCU_TBL As DataTable = zSQLCmd.ExecuteDataTable(zErr)
        Dim zRPos As Integer
        Dim zRCnt As Integer
        Dim zServerDt As DataTable
        Dim zServerRow As DataRow

        If erscMaster.Count > 0 Then
            Exit Sub
        End If

        If zErr.Count > 0 Then
            erscMaster.Add(zErr.Text)
            Exit Sub
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, M_BCU_TBL.Rows.Count)

        zRPos = 0
        zRCnt = M_BCU_TBL.Rows.Count

        ' An empty result exits here with the bar left at 0 of 0.
        If zRCnt = 0 Then
            Exit Sub
        End If

        'Retrieve Server table schema.
        zServerDt = GetServerStoredProcParameters("pfSyncPOS_AcCSMPaymentSettleAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' Rows are sent one by one, and an error on one row does not prevent the following rows
        ' from being sent and flagged.
        For Each zRow As DataRow In M_BCU_TBL.Rows
            zRPos = zRPos + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMPaymentSettle [{0}/{1}]...", zRPos.ToString, zRCnt.ToString))
            Application.DoEvents()

            Dim zTSBCmd As New StringBuilder

            With zTSBCmd
                .AppendLine("Exec pfSyncPOS_AcCSMPaymentSettleAddNewUpdateExists ")
                Dim zJ As Integer = 1
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    If zJ = 1 Then
                        .Append(String.Format("{0}", zServerRow("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", zServerRow("SmartCommandParam").ToString()))
                    End If
                    zJ = zJ + 1
                Next
            End With
            Dim zUpdateScript As New StringBuilder
            Dim zSmartCmd As New SmartCommand(zTSBCmd.ToString)
            With zSmartCmd
                For Each zServerRow In zServerDt.Select("", "ORDINAL_POSITION")
                    Dim zColName As String = zServerRow("PARAMETER_NAME_ONLY").ToString

                    If zRow.Table.Columns.IndexOf(zServerRow("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        ' Only columns that exist in the local result feed the matching server
                        ' parameters.
                        .SetParameter(zColName, zRow(zColName))
                    End If
                Next

                .SetParameter("SyncPOSDate", Today())
                .SetParameter("SyncPOSDateTime", Now())

                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now())

                ' Generating the script is outside the Try, so an exception here propagates to the
                ' caller.
                zUpdateScript.AppendLine(.GenerateScript(False))

                Dim zErrSub1 As New SmartAccErrMsgList
                Try
                    Dim zExeCmd As New SmartCommand(zUpdateScript.ToString)
                    zExeCmd.ExecuteNonQueryCommand(zErrSub1)
                    If zErrSub1.Count > 0 Then erscMaster.Add(zErrSub1.Text)
                    ' This tests this row's list only, as above.
                    If zErrSub1.Count = 0 Then
                        Dim zCmd As New System.Data.SqlClient.SqlCommand
                        zCmd.CommandType = CommandType.Text
                        ' All four columns must be equal for the flag to be set, so
                        ' TransactionDate has to round-trip exactly through the DateTime
                        ' parameter.
                        zCmd.CommandText = "UPDATE AcCSMPaymentSettle SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND AcPaymentCode = @AcPaymentCode AND CardNo = @CardNo AND TransactionDate = @TransactionDate "

                        Using zCmd
                            zCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = zRow("DocumentNo").ToString
                            zCmd.Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = zRow("AcPaymentCode").ToString
                            zCmd.Parameters.Add("@CardNo", SqlDbType.NVarChar).Value = zRow("CardNo").ToString
                            ' Convert.ToDateTime on a DBNull TransactionDate throws
                            ' InvalidCastException, which the Catch below records for this row
                            ' only.
                            zCmd.Parameters.Add("@TransactionDate", SqlDbType.DateTime).Value = Convert.ToDateTime(zRow("TransactionDate"))
                            ' Blocks until the update completes, and any message it returns is
                            ' copied to erscMaster.
                            zErrSub1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(zCmd).Result
                            If zErrSub1.Count > 0 Then
                                erscMaster.Add(zErrSub1.Text)
                            End If
                        End Using
                    End If 'No Error
                Catch ex As Exception
                    ' The exception text is added to this row's list, which is then appended to
                    ' erscMaster, and the loop moves on to the next row.
                    zErrSub1.Add(ex.ToString)
                    erscMaster.Add(zErrSub1.Text)
                End Try
            End With
        Next
    End Sub

#End Region
#End Region

End Class
