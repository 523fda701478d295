Imports System.IO

''' <summary>
''' Works on the batch command folder under the application directory:
''' BatchCommand\ and its Processed\ subfolder.
''' </summary>
Public Class SmartBatchFileManager

    ''' <summary>
    ''' The path ends in a backslash, so DoProcessBatchFile can build a target by joining it
    ''' directly to a bare file name.
    ''' </summary>
    Private FTargetBatchCommandDirectory As String
    ''' <summary>
    ''' Processed\ receives every file that DoProcessBatchFile handles, whether or not the file is
    ''' then run.
    ''' </summary>
    Private FTargetBatchCommandDirectory_Processed As String

    ReadOnly Property TargetBatchCommandDirectory As String
        Get
            Return FTargetBatchCommandDirectory
        End Get
    End Property

    Sub New()
        ' Both folders are built from the application directory, so they sit beside the
        ' executable; an app running from C:\App gets C:\App\BatchCommand\ and
        ' C:\App\BatchCommand\Processed\.
        FTargetBatchCommandDirectory = String.Format("{0}\BatchCommand\", My.Application.Info.DirectoryPath)
        FTargetBatchCommandDirectory_Processed = String.Format("{0}\BatchCommand\Processed\", My.Application.Info.DirectoryPath)
        ' The folders are created here so that later copies into Processed\ have a target. A
        ' creation failure is only logged, so the object is still built and the first move will
        ' fail instead.
        DoCreateBatchCommandDirectory()
    End Sub

    Private Sub DoCreateBatchCommandDirectory()

        Dim mErrorMessage As String

        ' Each folder gets its own Try, so a failure on one is logged and the loop still tries the
        ' other.
        For Each mDirectory As String In New String() {FTargetBatchCommandDirectory, FTargetBatchCommandDirectory_Processed}
            Try
                If Not Directory.Exists(mDirectory) Then
                    Directory.CreateDirectory(mDirectory)
                End If
            Catch ex As Exception
                mErrorMessage = String.Format("Failed to create directory: {0}{1}{1}{2}", mDirectory, vbCrLf, ex.Message)
                SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoCreateBatchCommandDirectory", "", "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Moves the file to Processed\ and, for a ".bat" file, runs the moved copy.
    ''' </summary>
    Public Function DoProcessBatchFile(ByVal paramFullFileName As String, ByVal paramFileName As String) As Boolean

        Dim mErrorMessage As String
        Dim mBatchCommandFullFileName As String
        Dim mResult As Boolean = False

        mBatchCommandFullFileName = String.Format("{0}{1}", FTargetBatchCommandDirectory_Processed, paramFileName)

        Try
            ' A copy with overwrite followed by a delete acts as a move that replaces any earlier
            ' file of the same name in Processed\. If the copy fails, the source stays where it
            ' is; if the delete fails, the copy remains but the method still returns False.
            File.Copy(paramFullFileName, mBatchCommandFullFileName, True)
            File.Delete(paramFullFileName)
        Catch ex As Exception
            mErrorMessage = String.Format("Failed to move: {0} to {1}{2}{2}{3}", paramFullFileName, mBatchCommandFullFileName, vbCrLf, ex.Message)
            SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
            Return False
        End Try

        ' The check is case-sensitive, so "RUN.BAT" is moved but never started, and the result
        ' stays False.
        If paramFileName.EndsWith(".bat") Then
            Try
                mErrorMessage = String.Format("Trying to execute: {0}", mBatchCommandFullFileName)
                SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
                ' The moved copy is started, not the original, with the application directory as
                ' its working folder. Start does not wait for the script to end.
                Process.Start(New ProcessStartInfo(mBatchCommandFullFileName) With {.WorkingDirectory = My.Application.Info.DirectoryPath})
                mResult = True
            Catch ex As Exception
                mErrorMessage = String.Format("Failed to execute: {0}{1}{1}{2}", mBatchCommandFullFileName, vbCrLf, ex.Message)
                SmartFileLogger.Instance.WriteToLog(mErrorMessage, "DoProcessBatchFile", "", "")
            End Try
        End If

        ' This is True only when a ".bat" file was moved and started. Any other file returns False
        ' even after a successful move.
        Return mResult

    End Function

End Class
