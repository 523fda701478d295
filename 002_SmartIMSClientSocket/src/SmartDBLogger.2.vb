' Writes activity records as rows of the AcClientSocketLog table through SmartSQLClient.Instance,
' using parameterised commands. A call flagged as batch complete first inserts its row. It then
' marks every row of that task and batch complete with the same timestamp, and then deletes the
' task's rows from all other batches, so the task keeps only the batch just completed. Any failure
' is swallowed, so logging never raises an exception to the caller.
Imports System.Text
Imports System.Data.SqlClient

Public Class SmartDBLogger
    Private Shared FInstance As SmartDBLogger
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creates one shared logger on the first call and returns it afterwards. The public
    ''' constructor still allows separate instances, which hold no state.
    ''' </summary>
    Public Shared Function Instance() As SmartDBLogger
        If FInstance Is Nothing Then
            FInstance = New SmartDBLogger()
        End If
        Return FInstance
    End Function

    Public Sub WriteToLog(ByVal paramMessage As String, ByVal paramTitle As String, ByVal paramTaskID As String, ByVal paramBatchID As String, Optional ByVal paramIsBatchComplete As Boolean = False)
        Try
            ' Captured once, so LogDate (the date part, at midnight), LogDateTime and any later
            ' LogBatchCompleteDate all come from the same moment.
            Dim dNow As DateTime = Now
            Dim strSQL As New StringBuilder
            With strSQL
                .AppendLine("INSERT INTO AcClientSocketLog(LogDate, LogDateTime, LogTitle, LogTaskID, LogBatchID, LogBatchComplete, LogMessage)")
                .AppendLine("VALUES(@LogDate, @LogDateTime, @LogTitle, @LogTaskID, @LogBatchID, @LogBatchComplete, @LogMessage)")
                Using cmd As New SqlCommand
                    With cmd
                        .CommandType = CommandType.Text
                        .CommandText = strSQL.ToString
                        With .Parameters
                            .Add("@LogDate", SqlDbType.DateTime).Value = dNow.Date
                            .Add("@LogDateTime", SqlDbType.DateTime).Value = dNow
                            .Add("@LogTitle", SqlDbType.NVarChar).Value = paramTitle
                            .Add("@LogTaskID", SqlDbType.NVarChar).Value = paramTaskID
                            .Add("@LogBatchID", SqlDbType.NVarChar).Value = paramBatchID
                            ' LogBatchComplete is stored as the text Y or N.
                            If paramIsBatchComplete Then
                                .Add("@LogBatchComplete", SqlDbType.NVarChar).Value = "Y"
                            Else
                                .Add("@LogBatchComplete", SqlDbType.NVarChar).Value = "N"
                            End If
                            .Add("@LogMessage", SqlDbType.NVarChar).Value = paramMessage
                            Dim aErr As New SmartAccErrMsgList
                            SmartSQLClient.Instance.ExecuteNonQuery(cmd)

                        End With
                    End With

                End Using
            End With

            ' Runs after the insert, so the update also marks the row just written as Y.
            If paramIsBatchComplete Then
                Dim strBatchComplete As New StringBuilder
                With strBatchComplete
                    .AppendLine("UPDATE AcClientSocketLog SET LogBatchComplete = @LogBatchComplete, LogBatchCompleteDate = @LogBatchCompleteDate WHERE LogTaskID = @LogTaskID AND LogBatchID = @LogBatchID")
                    Using cmd As New SqlCommand
                        With cmd
                            .CommandType = CommandType.Text
                            .CommandText = strBatchComplete.ToString
                            With .Parameters
                                .Add("@LogTaskID", SqlDbType.NVarChar).Value = paramTaskID
                                .Add("@LogBatchID", SqlDbType.NVarChar).Value = paramBatchID
                                ' Inside this block paramIsBatchComplete is True, so Y is always
                                ' the value written.
                                If paramIsBatchComplete Then
                                    .Add("@LogBatchComplete", SqlDbType.NVarChar).Value = "Y"
                                Else
                                    .Add("@LogBatchComplete", SqlDbType.NVarChar).Value = "N"
                                End If
                                .Add("@LogBatchCompleteDate", SqlDbType.DateTime).Value = dNow
                                Dim aErr As New SmartAccErrMsgList
                                Dim iRes As Integer = SmartSQLClient.Instance.ExecuteNonQuery(cmd).Count
                            End With
                        End With
                    End Using
                End With

                Dim sDBDel As New StringBuilder
                With sDBDel
                    ' Removes every row of this task whose batch ID differs, including older
                    ' incomplete batches; rows of the current batch stay.
                    .AppendLine("DELETE AcClientSocketLog WHERE LogTaskID = @LogTaskID AND LogBatchID <> @LogBatchID")
                    Using cmd As New SqlCommand
                        With cmd
                            .CommandType = CommandType.Text
                            .CommandText = sDBDel.ToString
                            With .Parameters
                                .Add("@LogTaskID", SqlDbType.NVarChar).Value = paramTaskID
                                .Add("@LogBatchID", SqlDbType.NVarChar).Value = paramBatchID
                                Dim aErr As New SmartAccErrMsgList
                                Dim iRes As Integer = SmartSQLClient.Instance.ExecuteNonQuery(cmd).Count
                            End With
                        End With
                    End Using
                End With

            End If

        Catch ex As Exception
            ' Do nothing
        End Try

    End Sub

End Class
