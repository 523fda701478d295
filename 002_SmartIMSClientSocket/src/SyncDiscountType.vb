''' <summary>
''' Mirrors the server's discount-type list into the local AcDiscount table in two passes. The first
''' pass fetches server rows into the inherited dtServerData table and sends each row to a local
''' upsert procedure. The second pass reads the local codes and deletes any code with no match in
''' dtServerData. Both passes reset and drive the same progress bar, and failures are appended to
''' the caller's eRscMaster list instead of being thrown. The delete pass runs only while that list
''' is empty, and start and end log entries are tagged with SyncProcessBatchID.
''' </summary>
Public Class SyncDiscountType
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Discount Type Download", SyncProcessBatchID), "", "")
        Dim objCmd As New SmartCommand("Exec pfSyncAcDiscountSelect @AcLocationID#s")


        ' The server selection is scoped by the location value that GetPOSCounterDownload returns.
        objCmd.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)

        dtServerData = objCmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar's maximum equals the server row count, so each row below advances it by one
        ' step; with zero rows the loop is skipped.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pending window messages are processed between rows so the form keeps repainting
            ' during a long download.
            System.Windows.Forms.Application.DoEvents()

            Using oCmd As New System.Data.SqlClient.SqlCommand
                oCmd.CommandType = CommandType.StoredProcedure
                oCmd.CommandText = "pfSyncAcDiscountAddNewUpdateExists" 'here we call stored procedure 

                ' Column values are passed as read, so a DBNull in the server row reaches the
                ' procedure as SQL NULL.
                oCmd.Parameters.Add("@AcDiscountCode", SqlDbType.NVarChar).Value = dr("AcDiscountCode")
                oCmd.Parameters.Add("@AcDiscountDesc", SqlDbType.NVarChar).Value = dr("AcDiscountDesc")
                oCmd.Parameters.Add("@DiscountType", SqlDbType.NVarChar).Value = dr("DiscountType")
                oCmd.Parameters.Add("@DiscountValue", SqlDbType.Decimal).Value = dr("DiscountValue")
                oCmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = dr("DisplaySeq")
                oCmd.Parameters.Add("@DisplayButtonBgColor", SqlDbType.BigInt).Value = dr("DisplayButtonBgColor")
                oCmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = dr("Active")
                oCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                oCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                oCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                oCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                oCmd.Parameters.Add("@Visible", SqlDbType.NVarChar).Value = dr("Visible")
                oCmd.Parameters.Add("@DisplayButtonText", SqlDbType.NVarChar).Value = dr("DisplayButtonText")
                oCmd.Parameters.Add("@DisplayType", SqlDbType.NVarChar).Value = dr("DisplayType")
                oCmd.Parameters.Add("@DisplayButtonImage", SqlDbType.VarBinary).Value = dr("DisplayButtonImage")

                ' Reading Result blocks until the upsert finishes, so rows are written one at a
                ' time in server order; a failed row only adds its message text and the loop
                ' carries on.
                Dim eRscMasterChild As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmd).Result
                If eRscMasterChild.Count > 0 Then eRscMaster.Add(eRscMasterChild.Text)
            End Using

        Next


        Dim cmdGetLocalData As New SmartSQLClientCommand("Select AcDiscountCode From AcDiscount")
        Dim dtLocalData As DataTable
        dtLocalData = cmdGetLocalData.ExecuteDataTable(eRscMaster)

        ' Any earlier message skips deletion, whether it came from the caller, the server fetch,
        ' an upsert or the local read, so local rows are never removed on the basis of a possibly
        ' incomplete server list.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLocalData.Rows.Count)

            For Each dr As DataRow In dtLocalData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim toCheck As New SmartCommand("AcDiscountCode=@AcDiscountCode#s")
                toCheck.SetParameter("AcDiscountCode", dr("AcDiscountCode").ToString)


                ' The match is done in memory against the server table, so no database call is
                ' made per row; for example, server codes A and B against local codes A, B and C
                ' delete only C.
                Dim drRows As DataRow() = dtServerData.Select(toCheck.GenerateScript(toCheck.SQL, False))

                If drRows.Length = 0 Then
                    Dim objCmdDelete2 As SmartSQLClientCommand
                    objCmdDelete2 = New SmartSQLClientCommand("Delete From AcDiscount Where AcDiscountCode=@AcDiscountCode#s")
                    objCmdDelete2.SetParameter("AcDiscountCode", dr("AcDiscountCode").ToString)
                    Dim eRscMasterChild2 As New SmartAccErrMsgList
                    eRscMasterChild2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmdDelete2.GenerateScript(objCmdDelete2.SQL)).Result
                    If eRscMasterChild2.Count > 0 Then eRscMaster.Add(eRscMasterChild2.Text)

                End If

            Next
        End If

        ' The end entry carries every accumulated message, including any that were already in
        ' eRscMaster when the method was called.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Discount Type Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Discount Type Download", SyncProcessBatchID), "", "")
        End If

    End Sub
End Class
