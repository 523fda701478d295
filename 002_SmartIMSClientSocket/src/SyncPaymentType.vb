' Downloads payment types for this POS location and makes the local AcPayment table match them.
' First, every downloaded row is inserted or updated through a stored procedure. Then each local
' payment code missing from the download is deleted. The deletion pass runs only when no error has
' been recorded up to that point. Some parameters are sent only when the installed version strings
' are high enough.
Imports SmartAccLibrary
Imports System.Data.SqlClient

Public Class SyncPaymentType : Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' The download is kept in the inherited dtServerData because the deletion pass compares
    ''' against it after the upsert loop.
    ''' </summary>
    Public Overloads Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Payment Type Download", SyncProcessBatchID))

        Dim oCmdSelect As New SmartCommand("Exec pfSyncAcPaymentSelect @AcLocationID#s")
        ' This uses the download location, whereas the other two sync classes here query the
        ' upload location.
        oCmdSelect.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        dtServerData = oCmdSelect.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each drServerData As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' One stored procedure call per downloaded row does the insert-or-update, so a row's
            ' error is added to eRscMaster and the loop continues.
            Using ocmd As New SqlClient.SqlCommand
                ocmd.CommandType = CommandType.StoredProcedure
                ocmd.CommandText = "pfSyncAcPaymentAddNewUpdateExists"

                ocmd.Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = drServerData("AcPaymentCode")
                ocmd.Parameters.Add("@AcPaymentDesc", SqlDbType.NVarChar).Value = drServerData("AcPaymentDesc")
                ocmd.Parameters.Add("@PaymentType", SqlDbType.NVarChar).Value = drServerData("PaymentType")
                ' Values are passed as they come from the row, so a NULL column is sent as SQL
                ' NULL.
                ocmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = drServerData("DisplaySeq")
                ocmd.Parameters.Add("@DisplayButtonBgColor", SqlDbType.BigInt).Value = drServerData("DisplayButtonBgColor")
                ocmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = drServerData("Active")
                ocmd.Parameters.Add("@IsSystem", SqlDbType.NVarChar).Value = drServerData("IsSystem")
                ocmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drServerData("CreateBy")
                ocmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServerData("CreateDate")
                ocmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drServerData("EditBy")
                ocmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServerData("EditDate")
                ocmd.Parameters.Add("@PaymentValue", SqlDbType.Decimal).Value = drServerData("PaymentValue")
                ocmd.Parameters.Add("@Visible", SqlDbType.NVarChar).Value = drServerData("Visible")
                ocmd.Parameters.Add("@IsForceBankName", SqlDbType.NVarChar).Value = drServerData("IsForceBankName")
                ocmd.Parameters.Add("@IsForceCardNo", SqlDbType.NVarChar).Value = drServerData("IsForceCardNo")
                ocmd.Parameters.Add("@IsForceApprovalCode", SqlDbType.NVarChar).Value = drServerData("IsForceApprovalCode")
                ocmd.Parameters.Add("@DisplayButtonText", SqlDbType.NVarChar).Value = drServerData("DisplayButtonText")
                ' Passed through ToString, so a NULL here is sent as text rather than as NULL.
                ocmd.Parameters.Add("@POSShortCutKey", SqlDbType.NVarChar).Value = drServerData("POSShortCutKey").ToString
                ocmd.Parameters.Add("@IsForceCheckUniqueCardNo", SqlDbType.NVarChar).Value = drServerData("IsForceCheckUniqueCardNo")
                ocmd.Parameters.Add("@DisplayButtonImage", SqlDbType.VarBinary).Value = drServerData("DisplayButtonImage")
                ' Versions are compared as strings, character by character. For example, "2021.3
                ' Build 0157" >= "2021.3 Build 0127" is true because '5' is greater than '2' at
                ' the first differing position. The extra parameter is added only on installations
                ' at or above that string.
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0127" Then
                    ocmd.Parameters.Add("@IsAllowExceedValue", SqlDbType.NVarChar).Value = drServerData("IsAllowExceedValue").ToString
                End If
                ' Both version checks must pass. VB's And evaluates both sides.
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0157" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0140" Then
                    ocmd.Parameters.Add("@IsEnableDeposit", SqlDbType.NVarChar).Value = drServerData("IsEnableDeposit").ToString
                End If
                ' .Result waits for the call, so rows are written strictly one after another.
                Dim eRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(ocmd).Result
                If eRscUpsert.Count > 0 Then
                    eRscMaster.Add(eRscUpsert.Text)
                End If
            End Using
        Next

        ' Lists every local payment code as the candidate set for deletion.
        Dim oCmd2 As New SmartSQLClientCommand("Select AcPaymentCode From AcPayment")
        Dim dtClient As DataTable = oCmd2.ExecuteDataTable(eRscMaster)

        ' After any recorded error, whether from the download, an upsert or the read just above,
        ' no local code is deleted.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtClient.Rows.Count)

            For Each drClient As DataRow In dtClient.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim oFilter As New SmartCommand("AcPaymentCode=@AcPaymentCode#s")
                oFilter.SetParameter("AcPaymentCode", drClient("AcPaymentCode").ToString)

                ' Builds a DataTable filter expression from the parameterised text and looks the
                ' code up in the downloaded rows. For example, with local codes A and B and a
                ' download holding only A, B finds nothing.
                Dim drServerData_Found As DataRow() = dtServerData.Select(oFilter.GenerateScript(oFilter.SQL, False))

                ' A local code with no match in the download is deleted. In the example above, B
                ' is removed and A is kept.
                If drServerData_Found.Length = 0 Then
                    Dim oCmd4 As New SmartSQLClientCommand("Delete From AcPayment Where AcPaymentCode=@AcPaymentCode#s")
                    oCmd4.SetParameter("AcPaymentCode", drClient("AcPaymentCode").ToString)
                    Dim eRscDeleteFromClient As New SmartAccErrMsgList
                    eRscDeleteFromClient = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmd4.GenerateScript(oCmd4.SQL)).Result
                    If eRscDeleteFromClient.Count > 0 Then
                        eRscMaster.Add(eRscDeleteFromClient.Text)
                    End If
                End If
            Next
        End If

        ' Reports the accumulated errors from the download, the upserts and any deletions, or a
        ' plain end marker when there were none.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Payment Type Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Payment Type Download", SyncProcessBatchID))
        End If
    End Sub

End Class
