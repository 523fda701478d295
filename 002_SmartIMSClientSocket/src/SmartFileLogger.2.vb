' Appends timestamped lines to a daily text file in a Log folder next to the executable, but only
' when SmartClientEmbeddedDB.Instance().EnableLogFile is exactly Y. The file name combines that
' instance's AcClientSocketID with the current date. Every failure is swallowed.
Imports System.IO

Public Class SmartFileLogger

    ''' <summary>
    ''' Ends with a backslash, so file names are appended straight to it.
    ''' </summary>
    Private LOG_DIRECTORY As String = String.Format("{0}\{1}\", My.Application.Info.DirectoryPath, "Log")
    Private Shared FInstance As SmartFileLogger

    Public Sub New()

    End Sub

    Public Shared Function Instance() As SmartFileLogger
        If FInstance Is Nothing Then
            FInstance = New SmartFileLogger()
        End If
        Return FInstance
    End Function

    Public Sub WriteToLog(ByVal paramMessage As String, ByVal paramTitle As String, Optional ByVal paramTaskID As String = "", Optional ByVal paramBatchID As String = "")
        Try
            If SmartClientEmbeddedDB.Instance().EnableLogFile <> "Y" Then
                Return
            End If

            If Not IO.Directory.Exists(LOG_DIRECTORY) Then
                IO.Directory.CreateDirectory(LOG_DIRECTORY)
            End If
            Dim curDate As DateTime = Now()
            Dim currentFileName As String = String.Format("{0}_Activity_Log_{1}.txt", SmartClientEmbeddedDB.Instance().AcClientSocketID, curDate.ToString("yyyy-MM-dd"))
            ' Opening with OpenOrCreate and closing at once makes sure the file exists before the
            ' append below.
            Using fs As New FileStream(LOG_DIRECTORY & currentFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                Using sw As New StreamWriter(fs)
                    sw.Close()
                End Using
                fs.Close()
            End Using

            Using fs As New FileStream(LOG_DIRECTORY & currentFileName, FileMode.Append, FileAccess.Write)
                Using sw As New StreamWriter(fs)
                    ' Each line has the form yyyy-MM-dd HH:mm:ss - title - message. The task and
                    ' batch IDs are not written.
                    sw.Write(String.Format("{0} - {1} - {2}{3}", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), paramTitle, paramMessage, vbNewLine))
                    sw.Close()
                End Using
                fs.Close()
            End Using
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

End Class
