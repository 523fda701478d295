''' <summary>
''' Holds the address, port, user name and password of an FTP server as plain settable properties,
''' with no checks and no defaults beyond those of the types.
''' </summary>
Public Class SmartFtpConnectionInfo
    Private FFtpServerAddress As String
    Private FFtpServerPort As Integer
    Private FFtpServerUserName As String
    Private FFtpServerPassword As String

    Public Sub New()

    End Sub

    Public Property FtpServerAddress() As String
        Get
            Return FFtpServerAddress
        End Get
        Set(ByVal value As String)
            FFtpServerAddress = value
        End Set
    End Property

    ''' <summary>
    ''' The port is 0 until it is assigned, and no range check is made here.
    ''' </summary>
    Public Property FtpServerPort() As Integer
        Get
            Return FFtpServerPort
        End Get
        Set(ByVal value As Integer)
            FFtpServerPort = value
        End Set
    End Property

    Public Property FtpServerUserName() As String
        Get
            Return FFtpServerUserName
        End Get
        Set(ByVal value As String)
            FFtpServerUserName = value
        End Set
    End Property

    Public Property FtpServerPassword() As String
        Get
            Return FFtpServerPassword
        End Get
        Set(ByVal value As String)
            FFtpServerPassword = value
        End Set
    End Property

End Class
