' Keeps two folders for each sync task under the application directory: a sync command folder and
' its Processed subfolder. It moves incoming batch files into the Processed subfolder. The
' constructor builds both paths from the task name and creates both folders at once, so
' DoProcessBatchFile can expect them to exist. Each batch file is copied, then the source is
' deleted, and success is reported only for names ending in ".syn". Failures at every step are
' logged through SmartFileLogger rather than raised to the caller.
Imports System.IO

Public Class SmartSyncFileManager

    Private FTargetSyncCommandDirectory As String
    Private FTargetSyncCommandDirectory_Processed As String
    ''' <summary>
    ''' The task name passed to the constructor, used as the last folder level of both paths.
    ''' </summary>
    Private FTargetSyncCommandTaskName As String = String.Empty

    ReadOnly Property TargetSyncCommandDirectory As String
        Get
            Return FTargetSyncCommandDirectory
        End Get
    End Property

    Sub New(ByVal paramTargetSyncCommandTaskName As String)
        FTargetSyncCommandTaskName = paramTargetSyncCommandTaskName
        ' With an application folder of C:\App and task name Stock this gives
        ' C:\App\SyncCommand\Stock\, and the trailing backslash lets a bare file name be appended
        ' directly.
        FTargetSyncCommandDirectory = String.Format("{0}\SyncCommand\{1}\", My.Application.Info.DirectoryPath, FTargetSyncCommandTaskName)
        FTargetSyncCommandDirectory_Processed = String.Format("{0}\SyncCommand\{1}\Processed\", My.Application.Info.DirectoryPath, FTargetSyncCommandTaskName)
        DoCreateSyncCommandDirectory()
    End Sub

    ''' <summary>
    ''' Each folder is checked and created in its own Try, so a failure on the first still lets the
    ''' second be attempted. Directory.CreateDirectory also creates any missing parent folders.
    ''' </summary>
    Private Sub DoCreateSyncCommandDirectory()

        Dim mErrorMessage As String

        Try
            If Not Directory.Exists(FTargetSyncCommandDirectory) Then
                Directory.CreateDirectory(FTargetSyncCommandDirectory)
            End If
        Catch ex As Exception
            mErrorMessage = String.Format("Failed to create directory: {0}{1}{1}{2}", _
                FTargetSyncCommandDirectory, vbCrLf, ex.Message)
            SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoCreateSyncCommandDirectory", "", "")
        End Try

        Try
            If Not Directory.Exists(FTargetSyncCommandDirectory_Processed) Then
                Directory.CreateDirectory(FTargetSyncCommandDirectory_Processed)
            End If
        Catch ex As Exception
            mErrorMessage = String.Format("Failed to create directory: {0}{1}{1}{2}", _
                FTargetSyncCommandDirectory_Processed, vbCrLf, ex.Message)
            SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoCreateSyncCommandDirectory", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' The target path is the Processed folder plus paramFileName, so paramFileName should be a
    ''' bare name without folders. The copy overwrites any earlier file of the same name.
    ''' </summary>
    Public Function DoProcessBatchFile(ByVal paramFullFileName As String, ByVal paramFileName As String) As Boolean

        Dim mErrorMessage As String
        Dim mSyncCommandFullFileName As String
        Dim mResult As Boolean = False
        Dim mCopied As Boolean = False

        ' For C:\App\SyncCommand\Stock\Processed\ and a.syn this yields
        ' C:\App\SyncCommand\Stock\Processed\a.syn.
        mSyncCommandFullFileName = String.Format("{0}{1}", _
            FTargetSyncCommandDirectory_Processed, paramFileName)

        Try
            File.Copy(paramFullFileName, _
                      mSyncCommandFullFileName, _
                      True)
            mCopied = True
        Catch ex As Exception
            mErrorMessage = String.Format("Failed to copy: {0} to {1}{2}{2}{3}", _
                paramFullFileName, mSyncCommandFullFileName, vbCrLf, ex.Message)
            SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
        End Try

        Try
            ' The source is removed only when the copy succeeded.
            If mCopied Then File.Delete(paramFullFileName)
        Catch ex As Exception
            mErrorMessage = String.Format("Failed to remove: {0}{1}{1}{2}", _
                paramFullFileName, vbCrLf, ex.Message)
            SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
        End Try

        ' Only names ending in ".syn", compared case-sensitively, can return True. Any other file
        ' returns False even when the copy and delete both succeeded.
        If paramFileName.EndsWith(".syn") Then
            Try
                mErrorMessage = String.Format("Trying to execute: {0}", mSyncCommandFullFileName)
                SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
                mResult = True
            Catch ex As Exception
                mResult = False
                mErrorMessage = String.Format("Failed to execute: {0}{1}{1}{2}", _
                    mSyncCommandFullFileName, vbCrLf, ex.Message)
                SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
            End Try
        End If

        Return mResult

    End Function

End Class
