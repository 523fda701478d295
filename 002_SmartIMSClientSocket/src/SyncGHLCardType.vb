''' <summary>
''' Mirrors the server's GHL card-type list into the local AcGHLCardType table. Server rows are
''' loaded into the inherited dtServerData table and upserted locally one by one. Local IDs that no
''' longer appear among the server rows are then deleted, but only if eRscMaster is still empty.
''' Progress is shown on the caller's bar, and all errors are collected in eRscMaster instead of
''' being thrown.
''' </summary>
Public Class SyncGHLCardType
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "GHL Card Type Download", SyncProcessBatchID), "", "")
        Dim objCmd As New SmartCommand("Exec pfSyncAcGHLCardTypeSelect")

        ' Unlike the discount download, this selection takes no location parameter.
        dtServerData = objCmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pending window messages are processed per row so the form stays responsive.
            System.Windows.Forms.Application.DoEvents()

            Using oCmd As New System.Data.SqlClient.SqlCommand
                oCmd.CommandType = CommandType.StoredProcedure
                oCmd.CommandText = "pfSyncAcGHLCardTypeAddNewUpdateExists" 'here we call stored procedure 

                ' Server column names differ from the procedure's parameters; AcPaymentCode, for
                ' example, feeds CardAccount.
                oCmd.Parameters.Add("@GHLCardTypeID", SqlDbType.VarChar).Value = dr("AcGHLCardTypeID")
                oCmd.Parameters.Add("@GHLCardTypeDesc", SqlDbType.VarChar).Value = dr("AcGHLCardTypeDesc")
                oCmd.Parameters.Add("@CardAccount", SqlDbType.VarChar).Value = dr("AcPaymentCode")

                ' Result waits for each upsert in turn, and a failure only records its text
                ' without stopping the loop.
                Dim eRscMasterChild As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmd).Result
                If eRscMasterChild.Count > 0 Then eRscMaster.Add(eRscMasterChild.Text)
            End Using

        Next


        Dim cmdGetLocalData As New SmartSQLClientCommand("Select GHLCardTypeID From AcGHLCardType")
        Dim dtLocalData As DataTable
        dtLocalData = cmdGetLocalData.ExecuteDataTable(eRscMaster)

        ' Deletion is skipped if any message exists so far, so a partial server fetch cannot wipe
        ' local card types.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLocalData.Rows.Count)

            For Each dr As DataRow In dtLocalData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                ' The filter names the server column AcGHLCardTypeID because it is evaluated
                ' against dtServerData, while the value comes from the local GHLCardTypeID column.
                Dim toCheck As New SmartCommand("AcGHLCardTypeID=@GHLCardTypeID#s")
                toCheck.SetParameter("GHLCardTypeID", dr("GHLCardTypeID").ToString)


                Dim drRows As DataRow() = dtServerData.Select(toCheck.GenerateScript(toCheck.SQL, False))

                ' No match means the local ID is absent on the server; for example, server IDs 1
                ' and 2 against local IDs 1, 2 and 3 delete only 3.
                If drRows.Length = 0 Then
                    Dim objCmdDelete2 As SmartSQLClientCommand
                    objCmdDelete2 = New SmartSQLClientCommand("Delete From AcGHLCardType Where GHLCardTypeID=@GHLCardTypeID#s")
                    objCmdDelete2.SetParameter("GHLCardTypeID", dr("GHLCardTypeID").ToString)
                    Dim eRscMasterChild2 As New SmartAccErrMsgList
                    eRscMasterChild2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(objCmdDelete2.GenerateScript(objCmdDelete2.SQL)).Result
                    If eRscMasterChild2.Count > 0 Then eRscMaster.Add(eRscMasterChild2.Text)

                End If

            Next
        End If

        ' The end log entry lists all collected messages, including any passed in by the caller.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "GHL Card Type Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "GHL Card Type Download", SyncProcessBatchID), "", "")
        End If

    End Sub
End Class
