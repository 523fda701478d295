' Runs the client's main routine when the application starts and records any unhandled exception
' in a per-day text log beside the executable. After logging, the handler keeps the application
' running instead of letting the exception end it.
Imports System.IO
Imports System.Text

Namespace My
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            cli00000.Main()
        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Any failure while building or writing the log is swallowed, so the handler itself
            ' can never throw.
            Try
                Dim logPath = $"{My.Application.Info.DirectoryPath}\ApplicationLog"
                If Not Directory.Exists(logPath) Then
                    Directory.CreateDirectory(logPath)
                End If

                ' The file name joins the client socket ID with the date as yyyyMMdd, giving one
                ' log per ID per day.
                Dim errorLogPath = $"{logPath}\{SmartClientEmbeddedDB.Instance().AcClientSocketID}_{Today.ToString("yyyyMMdd")}_Log.txt"

                Dim sb As New StringBuilder
                sb.AppendLine("<<BEGIN OF LOG>>")
                sb.AppendLine($"Unhandled Exception Encountered: {Now.ToString("yyyy-MM-dd HH:mm:ss")}")
                sb.AppendLine(e.Exception.ToString)
                sb.AppendLine("<<END OF LOG>>")
                ' Opening with append set to True keeps earlier entries from the same day.
                Dim w = My.Computer.FileSystem.OpenTextFileWriter(errorLogPath, True)
                w.WriteLine(sb.ToString)
                w.Close()
            Catch ex As Exception

            End Try
            ' Do not automatically terminate this application
            e.ExitApplication = False
        End Sub

    End Class
End Namespace
