' Downloads all GHL card types from the server and mirrors them into the local AcGHLCardType
' table. SynchronizeData reads the server list into dtServerData and upserts each row through a
' stored procedure. It then deletes local IDs that the server no longer returns. The server's
' AcGHLCardTypeID, AcGHLCardTypeDesc and AcPaymentCode columns feed the local ID, description and
' CardAccount parameters. Errors collect in the caller's eRscMaster, which also gates the delete
' pass and sets the content of the closing log entry.
Imports System.Data.SqlClient

Public Class SyncGHLCardType
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "GHL Card Type Download", SyncProcessBatchID), "", "")

        'Get Server Data
        Dim cmdGetServerData As New SmartCommand("Exec pfSyncAcGHLCardTypeSelect")
        ' No parameter is sent, so dtServerData holds the complete server list that the delete
        ' pass compares against.
        dtServerData = cmdGetServerData.ExecuteDataTable(eRscMaster)

        'Insert or Update records
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each drServer As DataRow In dtServerData.Rows
            'Increment Progress Bar
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cmdSQLServer As New SqlCommand
            cmdSQLServer.CommandType = CommandType.StoredProcedure
            cmdSQLServer.CommandText = "pfSyncAcGHLCardTypeAddNewUpdateExists"
            Using sqlServer As SqlCommand = cmdSQLServer
                sqlServer.Parameters.Add("@GHLCardTypeID", SqlDbType.VarChar).Value = drServer.Item("AcGHLCardTypeID")
                sqlServer.Parameters.Add("@GHLCardTypeDesc", SqlDbType.VarChar).Value = drServer.Item("AcGHLCardTypeDesc")
                sqlServer.Parameters.Add("@CardAccount", SqlDbType.VarChar).Value = drServer.Item("AcPaymentCode")

                ' .Result blocks until each upsert completes; a failing row is recorded and the
                ' next row still runs.
                Dim eRscRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlServer).Result
                If eRscRow.Count > 0 Then
                    eRscMaster.Add(eRscRow.Text)
                End If
            End Using
        Next

        '-----------------Start Delete-------------------

        Dim cmdGetLocalData As New SmartSQLClientCommand("Select GHLCardTypeID From AcGHLCardType")
        Dim dtLocalData As DataTable = cmdGetLocalData.ExecuteDataTable(eRscMaster)

        ' Skipped when any error is in eRscMaster, so a failed server read that leaves
        ' dtServerData empty cannot delete every local card type.
        If eRscMaster.Count = 0 Then
            'Delete, update progressbar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLocalData.Rows.Count)
            'Start Delete
            For Each drLocal As DataRow In dtLocalData.Rows
                'Increment Progress Bar
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmdCheckLocalDataStillExistInServer As New SmartCommand("AcGHLCardTypeID=@GHLCardTypeID#s")
                cmdCheckLocalDataStillExistInServer.SetParameter("GHLCardTypeID", drLocal("GHLCardTypeID").ToString())
                ' The filter names the server column AcGHLCardTypeID while the value comes from
                ' the local GHLCardTypeID column; with local X and Y and a server row for X only,
                ' Y finds no match and is deleted.
                Dim DrResult() As DataRow = dtServerData.Select(cmdCheckLocalDataStillExistInServer.GenerateScript(cmdCheckLocalDataStillExistInServer.SQL, False))

                If DrResult.Length = 0 Then
                    Dim cmdDeleteLocalData As New SmartSQLClientCommand("Delete From AcGHLCardType Where GHLCardTypeID=@GHLCardTypeID#s")
                    cmdDeleteLocalData.SetParameter("GHLCardTypeID", drLocal("GHLCardTypeID").ToString())
                    Dim eRscDelete As New SmartAccErrMsgList
                    eRscDelete = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdDeleteLocalData.GenerateScript(cmdDeleteLocalData.SQL)).Result
                    If eRscDelete.Count > 0 Then
                        eRscMaster.Add(eRscDelete.Text)
                    End If


                End If

            Next
        End If


        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "GHL Card Type Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "GHL Card Type Download", SyncProcessBatchID), "", "")
        End If

    End Sub


End Class
