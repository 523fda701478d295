' Brings the discount reason list, and on new enough POS and module versions the refund reason
' list, into line with the lists read through SmartCommand. Each list is read in full, and every
' row is sent to an add-or-update stored procedure through SmartSQLClient. On a full download the
' client table is truncated before the upserts. Otherwise, after the upserts, each client code
' missing from the read list is deleted. Both passes share dtServerData and eRscMaster, so errors
' left by the discount pass change what the refund pass does.
Imports SmartAccLibrary.CommonLib
Imports DevExpress.XtraEditors

Public Class SyncDiscountReason
    Inherits SmartSync

    ''' <summary>
    ''' True requests a full download: the table is truncated and refilled, and no deletion pass
    ''' runs.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Discount Reason Download", SyncProcessBatchID))

        Dim oCmd As SmartCommand
        oCmd = New SmartCommand("Exec pfSyncAcDiscountReasonSelect")
        dtServerData = oCmd.ExecuteDataTable(eRscMaster)

        ' The table is emptied only when the read raised no error, so a failed read never leaves
        ' it empty. eRscMaster is then replaced by the truncate's own result list, which loses
        ' nothing because it was empty.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcDiscountReason").Result
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)


        For Each drMaster As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()
            Using cmdUpdate As New SqlClient.SqlCommand
                With cmdUpdate
                    ' Each server row is passed field by field by parameter name, and a DBNull
                    ' field reaches the procedure as SQL NULL.
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "pfSyncAcDiscountReasonAddNewUpdateExists"

                    .Parameters.Add("@AcDiscountReasonCode", SqlDbType.NVarChar).Value = drMaster("AcDiscountReasonCode")
                    .Parameters.Add("@AcDiscountReasonDesc", SqlDbType.NVarChar).Value = drMaster("AcDiscountReasonDesc")
                    .Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = drMaster("DisplaySeq")

                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster("Stamp")

                    ' POSVersion and DynaModVersion are compared as strings against the same
                    ' value. IsAllowCustomRemark is sent only when both pass; otherwise the call
                    ' carries just the eight parameters above.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
                        .Parameters.Add("@IsAllowCustomRemark", SqlDbType.NVarChar).Value = drMaster("IsAllowCustomRemark")
                    End If

                    ' Each upsert's errors are added to eRscMaster. Any recorded error decides
                    ' whether the deletion pass below runs.
                    Dim eRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    If eRscUpsert.Count > 0 Then
                        eRscMaster.Add(eRscUpsert.Text)
                    End If
                End With
            End Using
        Next

        ' Deletion applies only to a partial download, since a full download has already truncated
        ' the table.
        If Not IsFreshDownloadAll Then
            Dim oCmdClientDB As New SmartSQLClientCommand("Select AcDiscountReasonCode From AcDiscountReason")
            Dim dtDiscountReason As DataTable = oCmdClientDB.ExecuteDataTable(eRscMaster)

            ' Deletion runs only while eRscMaster is empty, so a failed read, upsert or client
            ' select leaves every client row in place.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtDiscountReason.Rows.Count)

                For Each dr As DataRow In dtDiscountReason.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()
                    Dim oSmartModuleCmd As New SmartCommand("AcDiscountReasonCode=@AcDiscountReasonCode#s")
                    oSmartModuleCmd.SetParameter("AcDiscountReasonCode", dr("AcDiscountReasonCode").ToString)
                    ' The rendered text is used as a DataTable.Select filter on the read list.
                    ' Example: client codes A, B and C against a read list of A and C leave
                    ' drModule empty only for B, so only B is deleted.
                    Dim drModule = dtServerData.Select(oSmartModuleCmd.GenerateScript(oSmartModuleCmd.SQL))
                    If drModule.Length = 0 Then
                        Dim oCmdDelete As New SmartSQLClientCommand("Delete From AcDiscountReason Where AcDiscountReasonCode=@AcDiscountReasonCode#s")
                        oCmdDelete.SetParameter("AcDiscountReasonCode", dr("AcDiscountReasonCode").ToString)
                        Dim eRsc As New SmartAccErrMsgList
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdDelete.GenerateScript(oCmdDelete.SQL)).Result
                        If eRsc.Count > 0 Then
                            eRscMaster.Add(eRsc.Text)
                        End If
                    End If

                Next
            End If
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Discount Reason Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Discount Reason Download", SyncProcessBatchID))
        End If

        ' The refund reason pass runs after the discount log is closed. It is gated on the same
        ' two versions and runs whether or not the discount pass recorded errors.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
            SyncPosRefundReason(pbarMaster, eRscMaster)
        End If

    End Sub

    ''' <summary>
    ''' Applies the same read, truncate, upsert and delete steps as SynchronizeData to
    ''' AcPosRefundReason, through pfSyncAcPosRefundReasonSelect and
    ''' pfSyncAcPosRefundReasonAddNewUpdateExists, with its own Start and End log entries.
    ''' </summary>
    Private Sub SyncPosRefundReason(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Refund Reason Download", SyncProcessBatchID))

        Dim oCmd As SmartCommand
        oCmd = New SmartCommand("Exec pfSyncAcPosRefundReasonSelect")
        ' dtServerData now holds the refund reasons, so the discount rows read earlier are no
        ' longer reachable through it.
        dtServerData = oCmd.ExecuteDataTable(eRscMaster)

        ' eRscMaster still holds any errors from the discount pass here, so those errors also stop
        ' this truncate and, below, this deletion pass.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosRefundReason").Result
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)


        For Each drMaster As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()
            Using cmdUpdate As New SqlClient.SqlCommand
                With cmdUpdate
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "pfSyncAcPosRefundReasonAddNewUpdateExists"

                    .Parameters.Add("@AcPosRefundReasonCode", SqlDbType.NVarChar).Value = drMaster("AcPosRefundReasonCode")
                    .Parameters.Add("@AcPosRefundReasonDesc", SqlDbType.NVarChar).Value = drMaster("AcPosRefundReasonDesc")
                    .Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = drMaster("DisplaySeq")

                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster("Stamp")

                    ' Sent unconditionally, because the caller enters this method only once both
                    ' versions pass the gate.
                    .Parameters.Add("@IsAllowCustomRemark", SqlDbType.NVarChar).Value = drMaster("IsAllowCustomRemark")

                    Dim eRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    If eRscUpsert.Count > 0 Then
                        eRscMaster.Add(eRscUpsert.Text)
                    End If
                End With
            End Using
        Next

        If Not IsFreshDownloadAll Then
            Dim oCmdClientDB As New SmartSQLClientCommand("Select AcPosRefundReasonCode From AcPosRefundReason")
            Dim dtPosRefundReason As DataTable = oCmdClientDB.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPosRefundReason.Rows.Count)

                For Each dr As DataRow In dtPosRefundReason.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()
                    Dim oSmartModuleCmd As New SmartCommand("AcPosRefundReasonCode=@AcPosRefundReasonCode#s")
                    oSmartModuleCmd.SetParameter("AcPosRefundReasonCode", dr("AcPosRefundReasonCode").ToString)
                    Dim drModule = dtServerData.Select(oSmartModuleCmd.GenerateScript(oSmartModuleCmd.SQL))
                    If drModule.Length = 0 Then
                        Dim oCmdDelete As New SmartSQLClientCommand("Delete From AcPosRefundReason Where AcPosRefundReasonCode=@AcPosRefundReasonCode#s")
                        oCmdDelete.SetParameter("AcPosRefundReasonCode", dr("AcPosRefundReasonCode").ToString)
                        Dim eRsc As New SmartAccErrMsgList
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmdDelete.GenerateScript(oCmdDelete.SQL)).Result
                        If eRsc.Count > 0 Then
                            eRscMaster.Add(eRsc.Text)
                        End If
                    End If

                Next
            End If
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Refund Reason Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Refund Reason Download", SyncProcessBatchID))
        End If
    End Sub

End Class
