' Stands in for the Atp library here: Net.Ftp logs in to an FTP server, reads a file's size and downloads a
' file, going on from the end of a partial local copy, through the FluentFTP package, and raises Progress as
' the bytes arrive. Speed limits, keep-alive and encoding settings are taken and left to FluentFTP.
Imports System.IO
Imports System.Text
Imports FluentFTP

Namespace Atp.Net

    Public Class Ftp

        Private FHost As String
        Private FPort As Integer
        Private FClient As FtpClient

        Public Event Progress(ByVal sender As Object, ByVal e As Atp.IO.FileSystemProgressEventArgs)

#Region "Properties"
        Public Property MaxDownloadSpeed As Integer
        Public Property MaxUploadSpeed As Integer
        Public Property Passive As Boolean = True
        Public Property Timeout As Integer = 100000
        Public Property KeepAliveDuringTransfer As Boolean
        Public Property KeepAliveInterval As Integer
        Public Property TransferType As Atp.IO.FileTransferType
        Public Property Encoding As Encoding
        Public Property UseUtf8 As Boolean
#End Region

        Public Sub Connect(ByVal Host As String, ByVal Port As Integer)
            FHost = Host
            FPort = Port
        End Sub

        Public Sub Authenticate(ByVal UserName As String, ByVal Password As String)
            FClient = New FtpClient(FHost, UserName, Password, FPort)
            FClient.Config.DataConnectionType = If(Passive, FtpDataConnectionType.AutoPassive, FtpDataConnectionType.AutoActive)
            FClient.Config.DownloadDataType = If(TransferType = Atp.IO.FileTransferType.Binary, FtpDataType.Binary, FtpDataType.ASCII)
            FClient.Config.ConnectTimeout = Timeout
            FClient.Config.ReadTimeout = Timeout
            FClient.Config.DataConnectionConnectTimeout = Timeout
            FClient.Config.DataConnectionReadTimeout = Timeout
            FClient.Connect()
        End Sub

        Public Function GetFileLength(ByVal RemotePath As String) As Long
            Return FClient.GetFileSize(RemotePath)
        End Function

        Public Function ResumeDownloadFile(ByVal RemotePath As String, ByVal LocalPath As String) As Long
            Dim offset As Long = If(File.Exists(LocalPath), New FileInfo(LocalPath).Length, 0)
            Dim status As FtpStatus = FClient.DownloadFile(LocalPath, RemotePath, FtpLocalExists.Resume, FtpVerify.None,
                Sub(p As FtpProgress) RaiseEvent Progress(Me, New Atp.IO.FileSystemProgressEventArgs(CInt(p.Progress), p.TransferredBytes, CLng(p.TransferSpeed), p.ETA)))
            If status = FtpStatus.Failed Then Return -1
            Return New FileInfo(LocalPath).Length - offset
        End Function

    End Class

End Namespace
