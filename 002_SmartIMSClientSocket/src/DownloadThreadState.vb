''' <summary>
''' Bundles into one object everything needed to fetch one numbered chunk of a file from a URL into
''' a folder through an already open stream.
''' </summary>
Friend Class DownloadThreadState
    Public TargetUrl As String
    Public FileName As String
    Public DownloadFolder As String
    Public FileStream As System.IO.FileStream
    Public ChunkSize As Integer
    Public ChunkNo As Integer

    ''' <summary>
    ''' Each argument goes into its matching public field unchecked, so null strings or zero and
    ''' negative chunk values are stored as given.
    ''' </summary>
    Public Sub New(ByVal aTargetUrl As String, ByVal aFileName As String, ByVal aDownloadFolder As String, ByVal aFileStream As System.IO.FileStream, ByVal aChunkSize As Integer, ByVal aChunkNo As Integer)
        TargetUrl = aTargetUrl
        FileName = aFileName
        FileStream = aFileStream
        ChunkSize = aChunkSize
        ChunkNo = aChunkNo
        DownloadFolder = aDownloadFolder
    End Sub
End Class
