' Keeps a per-task command folder and a Processed subfolder under the application directory, and
' moves incoming files into Processed one at a time. The constructor builds both paths from the
' task name and creates the folders, so DoProcessBatchFile can rely on the Processed path unless
' creation failed and was only logged. Each file is copied, then the source is deleted, and only
' files ending in .syn report success.
Imports System.Data.SqlClient
Imports SmartAccLibrary

Public Class SmartSyncFileManager
    Private FTargetSyncCommandDirectory As String
    Private FTargetSyncCommandDirectory_Processed As String
    Private FTargetSyncCommandTaskName As String = String.Empty

    Public ReadOnly Property TargetSyncCommandDirectory As String
        Get
            Return FTargetSyncCommandDirectory
        End Get
    End Property

    Public Sub New(ByVal paramTargetSyncCommandTaskName As String)
        FTargetSyncCommandTaskName = paramTargetSyncCommandTaskName
        ' For task name Stock the paths become <application folder>\SyncCommand\Stock\ and
        ' ...\SyncCommand\Stock\Processed\; both end in a backslash so a file name can be appended
        ' directly.
        FTargetSyncCommandDirectory = String.Format("{0}\SyncCommand\{1}\", My.Application.Info.DirectoryPath, FTargetSyncCommandTaskName)
        FTargetSyncCommandDirectory_Processed = String.Format("{0}\SyncCommand\{1}\Processed\", My.Application.Info.DirectoryPath, FTargetSyncCommandTaskName)

        DoCreateSyncCommandDirectory()
    End Sub

    ''' <summary>
    ''' Each folder gets its own Try, so a failure on the main folder is logged without stopping the
    ''' attempt on Processed; errors are logged, not rethrown.
    ''' </summary>
    Private Sub DoCreateSyncCommandDirectory()
        Try
            If IO.Directory.Exists(FTargetSyncCommandDirectory) = False Then
                IO.Directory.CreateDirectory(FTargetSyncCommandDirectory)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to create directory: {0}{1}{1}{2}", FTargetSyncCommandDirectory, vbCrLf, ex.Message), "DoCreateSyncCommandDirectory", "", "")
        End Try

        Try
            If IO.Directory.Exists(FTargetSyncCommandDirectory_Processed) = False Then
                IO.Directory.CreateDirectory(FTargetSyncCommandDirectory_Processed)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to create directory: {0}{1}{1}{2}", FTargetSyncCommandDirectory_Processed, vbCrLf, ex.Message), "DoCreateSyncCommandDirectory", "", "")
        End Try
    End Sub

    Public Function DoProcessBatchFile(ByVal paramFullFileName As String, ByVal paramFileName As String) As Boolean
        ' Nothing for a Boolean is False, so a file not ending in .syn returns False even after it
        ' has been moved.
        Dim vResult As Boolean = Nothing
        Dim vNewFullFileName As String = String.Format("{0}{1}", FTargetSyncCommandDirectory_Processed, paramFileName)

        Try
            ' Overwrite is on, so a same-named file already in Processed is replaced; if the copy
            ' fails the source stays in place and False is returned.
            IO.File.Copy(paramFullFileName, vNewFullFileName, True)
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to copy: {0} to {1}{2}{2}{3}", paramFullFileName, vNewFullFileName, vbCrLf, ex.Message), "DoProcessBatchFile", "", "")
            Return False
        End Try
        Try
            ' Delete runs only after a successful copy; if it fails, the file remains in both
            ' folders, the error is logged and processing continues.
            IO.File.Delete(paramFullFileName)
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to remove: {0}{1}{1}{2}", paramFullFileName, vbCrLf, ex.Message), "DoProcessBatchFile", "", "")
        End Try

        ' The check is case-sensitive, so a name ending in .SYN returns False.
        If paramFileName.EndsWith(".syn") Then
            Try
                SmartFileLogger.Instance.WriteToLog(String.Format("Trying to execute: {0}", vNewFullFileName), "DoProcessBatchFile", "", "")
                vResult = True
            Catch ex As Exception
                vResult = False
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to execute: {0}{1}{1}{2}", vNewFullFileName, vbCrLf, ex.Message), "DoProcessBatchFile", "", "")
            End Try
        End If
        Return vResult
    End Function
End Class
