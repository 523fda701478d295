' Stands in for SQL Server Management Objects (Microsoft.SqlServer.Management.Smo) here: Backup.SqlBackup runs
' BACKUP DATABASE on the server through System.Data.SqlClient and raises PercentComplete from the server's
' "percent processed" messages.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Common

Namespace Microsoft.SqlServer.Management.Smo

    Public Enum BackupActionType
        Database
    End Enum

    Public Enum BackupTruncateLogType
        TruncateOnly
    End Enum

    Public Enum DeviceType
        File
    End Enum

    Public Class Server

        Private FConnectionContext As ServerConnection

        Public Sub New(ByVal ServerConnection As ServerConnection)
            FConnectionContext = ServerConnection
        End Sub

        Public ReadOnly Property ConnectionContext As ServerConnection
            Get
                Return FConnectionContext
            End Get
        End Property

    End Class

    Public Class PercentCompleteEventArgs
        Inherits EventArgs

        Private FPercent As Integer

        Public Sub New(ByVal Percent As Integer)
            FPercent = Percent
        End Sub

        Public ReadOnly Property Percent As Integer
            Get
                Return FPercent
            End Get
        End Property

    End Class

    Public Class BackupDeviceList

        Private FFiles As New List(Of String)

        ''' <summary>
        ''' The DeviceType argument is ignored in this stub and every name is later written as a
        ''' DISK target, unlike SMO, which backs up to the device type it is given.
        ''' </summary>
        Public Sub AddDevice(ByVal Name As String, ByVal DeviceType As DeviceType)
            FFiles.Add(Name)
        End Sub

        Public ReadOnly Property Files As List(Of String)
            Get
                Return FFiles
            End Get
        End Property

    End Class

    Public Class Backup

        Private Const PercentProcessedMessage As Integer = 3211

        Private FDevices As New BackupDeviceList

        Public Event PercentComplete(ByVal sender As Object, ByVal e As PercentCompleteEventArgs)

#Region "Properties"
        Public Property Action As BackupActionType
        Public Property BackupSetName As String
        Public Property BackupSetDescription As String
        Public Property Database As String
        Public Property Incremental As Boolean
        ' Applies to log backups only; a database backup leaves the log as it is.
        Public Property LogTruncation As BackupTruncateLogType
        Public Property PercentCompleteNotification As Integer

        Public ReadOnly Property Devices As BackupDeviceList
            Get
                Return FDevices
            End Get
        End Property
#End Region

        ''' <summary>
        ''' This stub always runs BACKUP DATABASE and never reads Action or LogTruncation, unlike
        ''' SMO, where Action chooses a database, log or file backup and LogTruncation steers log
        ''' backups.
        ''' </summary>
        Public Sub SqlBackup(ByVal Srv As Server)
            Using conn As New SqlConnection(Srv.ConnectionContext.ConnectionString)
                AddHandler conn.InfoMessage, AddressOf OnInfoMessage
                conn.Open()
                Using cmd As SqlCommand = conn.CreateCommand()
                    Dim disks As New List(Of String)
                    For i As Integer = 0 To FDevices.Files.Count - 1
                        disks.Add("DISK = @Disk" & i)
                        cmd.Parameters.AddWithValue("@Disk" & i, FDevices.Files(i))
                    Next
                    cmd.CommandText = "BACKUP DATABASE @Database TO " & String.Join(", ", disks) & " WITH NAME = @Name, DESCRIPTION = @Description" &
                        If(Incremental, ", DIFFERENTIAL", String.Empty) &
                        If(PercentCompleteNotification > 0, ", STATS = " & PercentCompleteNotification, String.Empty)
                    cmd.Parameters.AddWithValue("@Database", Database)
                    cmd.Parameters.AddWithValue("@Name", If(BackupSetName, String.Empty))
                    cmd.Parameters.AddWithValue("@Description", If(BackupSetDescription, String.Empty))
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Private Sub OnInfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            For Each err As SqlError In e.Errors
                If err.Number = PercentProcessedMessage Then
                    RaiseEvent PercentComplete(Me, New PercentCompleteEventArgs(CInt(err.Message.Split(" "c)(0))))
                End If
            Next
        End Sub

    End Class

End Namespace
