' Mirrors the discount reason list into AcDiscountReason, and on newer builds the POS refund
' reason list into AcPosRefundReason, from rows returned by the pfSync select procedures. Each
' list follows the same steps. Rows are fetched into the inherited dtServerData, the table is
' truncated first on a fresh download, and then each row is upserted through a stored procedure.
' On an incremental run, local codes missing from the fetched rows are then deleted, so the table
' ends up matching the source. SyncPosRefundReason runs last and shares eRscMaster and
' dtServerData, so errors from the discount pass affect the refund pass.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Public Class SyncDiscountReason : Inherits SmartSync
    ''' <summary>
    ''' DownloadAll True means each table is truncated before loading and the delete pass is
    ''' skipped. False keeps existing rows and prunes them afterwards.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.new()
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Overloads Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        Dim oSyncFileCmd As SmartCommand

        SmartFileLogger.Instance.WriteToLog("Start", $"Discount Reason Download ({SyncProcessBatchID})")

        oSyncFileCmd = New SmartCommand("Exec pfSyncAcDiscountReasonSelect")
        dtServerData = oSyncFileCmd.ExecuteDataTable(eRscMaster)

        ' The truncate happens only when the fetch raised no error, so a failed fetch never
        ' empties the table. Because eRscMaster is empty at this point, replacing it with the
        ' truncate's result loses no earlier message.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcDiscountReason").Result
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        Dim row As DataRow

        For Each row In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' The procedure receives each column value as fetched, so DBNull values reach it
            ' unchanged.
            Using cmd As New SqlClient.SqlCommand
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "pfSyncAcDiscountReasonAddNewUpdateExists"

                cmd.Parameters.Add("@AcDiscountReasonCode", SqlDbType.NVarChar).Value = row("AcDiscountReasonCode")
                cmd.Parameters.Add("@AcDiscountReasonDesc", SqlDbType.NVarChar).Value = row("AcDiscountReasonDesc")
                cmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = row("DisplaySeq")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")

                ' An upsert failure is recorded, and the loop goes on with the next row.
                Dim erUpsert As SmartAccLibrary.SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                If erUpsert.Count > 0 Then
                    eRscMaster.Add(erUpsert.Text)
                End If

            End Using
        Next

        '| Check Data Exists
        If Not IsFreshDownloadAll Then
            Dim oDataCmd As New SmartSQLClientCommand("Select AcDiscountReasonCode From AcDiscountReason")
            Dim dtCheck As DataTable = oDataCmd.ExecuteDataTable(eRscMaster)

            ' Rows are deleted only when the run so far has no errors, so a fetch or upsert
            ' failure never removes local codes. Example: local codes A, B and C against fetched A
            ' and C delete only B.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtCheck.Rows.Count)

                For Each row In dtCheck.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim oDataSelect As New SmartCommand("AcDiscountReasonCode=@AcDiscountReasonCode#s")
                    oDataSelect.SetParameter("AcDiscountReasonCode", row("AcDiscountReasonCode").ToString)
                    ' The parameter is rendered into a DataTable.Select filter, so the match is
                    ' checked against the fetched rows in memory.
                    Dim drServerRows As DataRow() = dtServerData.Select(oDataSelect.GenerateScript(oDataSelect.SQL))
                    If drServerRows.Length = 0 Then
                        Dim oDataDelete As New SmartSQLClientCommand("Delete From AcDiscountReason Where AcDiscountReasonCode=@AcDiscountReasonCode#s")
                        oDataDelete.SetParameter("AcDiscountReasonCode", row("AcDiscountReasonCode").ToString)
                        Dim erSQL As SmartAccLibrary.SmartAccErrMsgList = New SmartAccLibrary.SmartAccErrMsgList
                        erSQL = SmartSQLClient.Instance.ExecuteNonQueryAsync(oDataDelete.GenerateScript(oDataDelete.SQL)).Result
                        If erSQL.Count > 0 Then
                            eRscMaster.Add(erSQL.Text)
                        End If
                    End If
                Next
            End If
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Discount Reason Download ({SyncProcessBatchID})")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Discount Reason Download ({SyncProcessBatchID})")
        End If

        '| Check Update
        If SmartUpdaterInfo.Instance.POSVersion >= "2026.1 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0002" Then
            SyncPosRefundReason(pbarMaster, eRscMaster)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same fetch, truncate, upsert and prune steps as the discount reasons, adding
    ''' IsAllowCustomRemark to the upsert.
    ''' </summary>
    Private Sub SyncPosRefundReason(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        Dim oSyncFileCmd As SmartCommand

        SmartFileLogger.Instance.WriteToLog("Start", $"Refund Reason Download ({SyncProcessBatchID})")

        oSyncFileCmd = New SmartCommand("Exec pfSyncAcPosRefundReasonSelect")
        dtServerData = oSyncFileCmd.ExecuteDataTable(eRscMaster)

        ' eRscMaster still holds any errors from the discount reason pass, so those errors also
        ' block this truncate and the delete pass below.
        If IsFreshDownloadAll And eRscMaster.Count = 0 Then
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcPosRefundReason").Result
        End If

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        Dim row As DataRow

        ' The discount rows in dtServerData have been replaced by the refund reason rows, and the
        ' delete check below relies on that.
        For Each row In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmd As New SqlClient.SqlCommand
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "pfSyncAcPosRefundReasonAddNewUpdateExists"

                cmd.Parameters.Add("@AcPosRefundReasonCode", SqlDbType.NVarChar).Value = row("AcPosRefundReasonCode")
                cmd.Parameters.Add("@AcPosRefundReasonDesc", SqlDbType.NVarChar).Value = row("AcPosRefundReasonDesc")
                cmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = row("DisplaySeq")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")
                cmd.Parameters.Add("@IsAllowCustomRemark", SqlDbType.NVarChar).Value = row("IsAllowCustomRemark")

                Dim erUpsert As SmartAccLibrary.SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                If erUpsert.Count > 0 Then
                    eRscMaster.Add(erUpsert.Text)
                End If

            End Using
        Next

        '| Check Data Exists
        If Not IsFreshDownloadAll Then
            Dim oDataCmd As New SmartSQLClientCommand("Select AcPosRefundReasonCode From AcPosRefundReason")
            Dim dtCheck As DataTable = oDataCmd.ExecuteDataTable(eRscMaster)

            ' This check uses the same rule as the discount pass: no row is deleted once any error
            ' is recorded in the run.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtCheck.Rows.Count)

                For Each row In dtCheck.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim oDataSelect As New SmartCommand("AcPosRefundReasonCode=@AcPosRefundReasonCode#s")
                    oDataSelect.SetParameter("AcPosRefundReasonCode", row("AcPosRefundReasonCode").ToString)
                    Dim drServerRows As DataRow() = dtServerData.Select(oDataSelect.GenerateScript(oDataSelect.SQL))
                    If drServerRows.Length = 0 Then
                        Dim oDataDelete As New SmartSQLClientCommand("Delete From AcPosRefundReason Where AcPosRefundReasonCode=@AcPosRefundReasonCode#s")
                        oDataDelete.SetParameter("AcPosRefundReasonCode", row("AcPosRefundReasonCode").ToString)
                        Dim erSQL As SmartAccLibrary.SmartAccErrMsgList = New SmartAccLibrary.SmartAccErrMsgList
                        erSQL = SmartSQLClient.Instance.ExecuteNonQueryAsync(oDataDelete.GenerateScript(oDataDelete.SQL)).Result
                        If erSQL.Count > 0 Then
                            eRscMaster.Add(erSQL.Text)
                        End If
                    End If
                Next
            End If
        End If

        ' Because eRscMaster is shared, this log entry repeats any discount reason errors along
        ' with the refund reason ones.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Refund Reason Download ({SyncProcessBatchID})")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Refund Reason Download ({SyncProcessBatchID})")
        End If
    End Sub


End Class
