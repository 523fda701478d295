Imports System.Data.SqlClient
''' <summary>
''' SmartDBLogger.
''' Table provided will be AcClientSocketLog
''' Table properties:
''' LogDateTime
''' LogDate
''' LogTitle
''' LogTaskID
''' LogBatchID
''' LogBatchComplete
''' LogMessage
''' LogBatchCompleteDate
''' </summary>
Public Class SmartDBLogger
    ''' <summary>
    ''' Shared instance handed out by Instance; it is created on the first call and reused after
    ''' that.
    ''' </summary>
    Shared FInstance As SmartDBLogger
    Public Sub New()

    End Sub

    Public Shared Function Instance() As SmartDBLogger
        If FInstance Is Nothing Then
            FInstance = New SmartDBLogger()
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' Inserts one log row. When paramIsBatchComplete is True, it then marks every row of the same
    ''' task and batch as complete and deletes the task's rows from other batches, so only this
    ''' batch's rows remain for the task. All three statements go through
    ''' SmartSQLClient.Instance.ExecuteNonQuery. Any exception is caught and dropped, so a failure
    ''' is silent and also skips the statements after it.
    ''' </summary>
    Public Sub WriteToLog(ByVal paramMessage As String, ByVal paramTitle As String, ByVal paramTaskID As String, ByVal paramBatchID As String, Optional ByVal paramIsBatchComplete As Boolean = False)
        Try
            'Logging to AcClientSocketLog
            Dim curDate As Date = Now
            Dim sb As System.Text.StringBuilder
            sb = New System.Text.StringBuilder()
            With sb
                ' LogBatchCompleteDate is not set by this insert; only the update below writes it.
                .AppendLine("INSERT INTO AcClientSocketLog(LogDate, LogDateTime, LogTitle, LogTaskID, LogBatchID, LogBatchComplete, LogMessage)")
                .AppendLine("VALUES(@LogDate, @LogDateTime, @LogTitle, @LogTaskID, @LogBatchID, @LogBatchComplete, @LogMessage)")
            End With
            Dim sqlcomm As SqlClient.SqlCommand = New SqlClient.SqlCommand
            sqlcomm.CommandType = Data.CommandType.Text
            sqlcomm.CommandText = sb.ToString()
            Using cmd As SqlClient.SqlCommand = sqlcomm
                With cmd.Parameters
                    ' LogDate holds the date part only: a call at 14:05 stores that day at 00:00,
                    ' while LogDateTime keeps 14:05.
                    .Add("@LogDate", Data.SqlDbType.DateTime).Value = curDate.Date
                    .Add("@LogDateTime", Data.SqlDbType.DateTime).Value = curDate
                    .Add("@LogTitle", Data.SqlDbType.NVarChar).Value = paramTitle
                    .Add("@LogTaskID", Data.SqlDbType.NVarChar).Value = paramTaskID
                    .Add("@LogBatchID", Data.SqlDbType.NVarChar).Value = paramBatchID
                    ' The completion flag is stored as the text 'Y' or 'N'.
                    If paramIsBatchComplete Then
                        .Add("@LogBatchComplete", Data.SqlDbType.NVarChar).Value = "Y"
                    Else
                        .Add("@LogBatchComplete", Data.SqlDbType.NVarChar).Value = "N"
                    End If
                    .Add("@LogMessage", Data.SqlDbType.NVarChar).Value = paramMessage
                    Dim errList As New SmartAccErrMsgList
                    errList = SmartSQLClient.Instance.ExecuteNonQuery(cmd)
                End With
            End Using
            ' The update and delete run after the insert, so the new row is itself marked complete
            ' and kept.
            If paramIsBatchComplete Then
                'Update LogBatchComplete
                Dim sbu As System.Text.StringBuilder
                sbu = New System.Text.StringBuilder()
                With sbu
                    ' Marks all rows with this task and batch, including earlier ones, with the
                    ' same completion time.
                    .AppendLine("UPDATE AcClientSocketLog SET LogBatchComplete = @LogBatchComplete, LogBatchCompleteDate = @LogBatchCompleteDate WHERE LogTaskID = @LogTaskID AND LogBatchID = @LogBatchID")
                End With
                Dim sqlcommu As SqlClient.SqlCommand = New SqlClient.SqlCommand
                sqlcommu.CommandType = Data.CommandType.Text
                sqlcommu.CommandText = sbu.ToString()
                Using cmdu As SqlClient.SqlCommand = sqlcommu
                    With cmdu.Parameters
                        .Add("@LogTaskID", Data.SqlDbType.NVarChar).Value = paramTaskID
                        .Add("@LogBatchID", Data.SqlDbType.NVarChar).Value = paramBatchID
                        If paramIsBatchComplete Then
                            .Add("@LogBatchComplete", Data.SqlDbType.NVarChar).Value = "Y"
                        Else
                            .Add("@LogBatchComplete", Data.SqlDbType.NVarChar).Value = "N"
                        End If
                        ' Same curDate as the insert, so the completion date equals the new row's
                        ' LogDateTime.
                        .Add("@LogBatchCompleteDate", Data.SqlDbType.DateTime).Value = curDate
                        Dim errList As New SmartAccErrMsgList
                        errList = SmartSQLClient.Instance.ExecuteNonQuery(cmdu)
                    End With
                End Using

                'Delete data
                Dim sbd As New System.Text.StringBuilder
                ' Keeps rows whose batch ID equals paramBatchID and removes this task's rows from
                ' every other batch, including batches never marked complete.
                sbd.AppendLine("DELETE AcClientSocketLog WHERE LogTaskID = @LogTaskID AND LogBatchID <> @LogBatchID")
                Dim sqlcommd As SqlClient.SqlCommand = New SqlClient.SqlCommand
                sqlcommd.CommandType = Data.CommandType.Text
                sqlcommd.CommandText = sbd.ToString()
                Using cmdd As SqlClient.SqlCommand = sqlcommd
                    With cmdd.Parameters
                        .Add("@LogTaskID", Data.SqlDbType.NVarChar).Value = paramTaskID
                        .Add("@LogBatchID", Data.SqlDbType.NVarChar).Value = paramBatchID
                        Dim errList As New SmartAccErrMsgList
                        errList = SmartSQLClient.Instance.ExecuteNonQuery(cmdd)
                    End With
                End Using

            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
