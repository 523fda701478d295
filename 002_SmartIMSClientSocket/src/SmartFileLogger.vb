Imports System.IO
''' <summary>
''' SmartFileLogger.
''' </summary>
Public Class SmartFileLogger
    Shared FInstance As SmartFileLogger
    ''' <summary>
    ''' Ends in a backslash so the file name can be appended directly.
    ''' </summary>
    Private LOG_DIRECTORY As String = String.Format("{0}\{1}\", My.Application.Info.DirectoryPath, "Log")
    Public Sub New()

    End Sub

    Public Shared Function Instance() As SmartFileLogger
        If FInstance Is Nothing Then
            FInstance = New SmartFileLogger()
        End If
        Return FInstance
    End Function
    ''' <summary>
    ''' Any exception, such as a locked file or a denied directory, is caught and dropped, so a
    ''' failed write is silent.
    ''' </summary>
    Public Sub WriteToLog(ByVal paramMessage As String, ByVal paramTitle As String, Optional ByVal paramTaskID As String = "", Optional ByVal paramBatchID As String = "")
        Try
            'check if SmartClientEmbeddedDB.Instance.EnableLogFile = 'Y' that will conclude that log file enable by client
            If SmartClientEmbeddedDB.Instance.EnableLogFile <> "Y" Then Exit Sub

            'check if directory is not exist, must be create the directory
            If Not Directory.Exists(LOG_DIRECTORY) Then
                Directory.CreateDirectory(LOG_DIRECTORY)
            End If

            Dim curDate As Date = Now
            ' Makes one file per client socket ID per day, named
            ' <ID>_Activity_Log_<yyyy-MM-dd>.txt, so a new file starts at the first write after
            ' midnight.
            Dim fileName As String = String.Format("{0}_Activity_Log_{1}.txt", SmartClientEmbeddedDB.Instance.AcClientSocketID, curDate.ToString("yyyy-MM-dd"))

            ' OpenOrCreate makes an empty file if one is missing and does not truncate an existing
            ' one; the append below then adds to it.
            Using fs = New FileStream(LOG_DIRECTORY & fileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                Using w As StreamWriter = New StreamWriter(fs)
                    w.Close()
                End Using
                fs.Close()
            End Using
            Using fs = New FileStream(LOG_DIRECTORY & fileName, FileMode.Append, FileAccess.Write)
                Using w As StreamWriter = New StreamWriter(fs)
                    ' Each entry is one line: the timestamp, title and message, separated by " -
                    ' ".
                    w.Write(String.Format("{0} - {1} - {2}{3}", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), paramTitle, paramMessage, vbCrLf))
                    w.Close()
                End Using
                fs.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub

End Class
