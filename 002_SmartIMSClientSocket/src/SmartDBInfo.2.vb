''' <summary>
''' Parses a semicolon-separated list of name=value pairs and keeps the server, database, user,
''' password and integrated-security settings. DotnetFrameworkConnectionString turns these back into
''' a SqlClient-style connection string, while the original text stays in ConnectionString.
''' </summary>
Public Class SmartDBInfo

    Private FConnectionString As String
    Private FInstanceName As String
    Private FDatabaseName As String
    Private FIsIntegratedSecurity As Boolean
    Private FUserName As String
    Private FPassword As String

    Public ReadOnly Property ConnectionString As String
        Get
            Return FConnectionString
        End Get
    End Property

    Public ReadOnly Property InstanceName As String
        Get
            Return FInstanceName
        End Get
    End Property

    Public ReadOnly Property DatabaseName As String
        Get
            Return FDatabaseName
        End Get
    End Property

    Public ReadOnly Property IsIntegratedSecurity As Boolean
        Get
            Return FIsIntegratedSecurity
        End Get
    End Property

    Public ReadOnly Property UserName As String
        Get
            Return FUserName
        End Get
    End Property

    Public ReadOnly Property Password As String
        Get
            Return FPassword
        End Get
    End Property

    ''' <summary>
    ''' Chooses the form by FIsIntegratedSecurity. For example, server SRV1 and database Stock with
    ''' integrated security give Server=SRV1;Database=Stock;Trusted_Connection=True; otherwise User
    ''' Id and Password are added from the parsed values. Parts that were never set appear as empty
    ''' text.
    ''' </summary>
    Public ReadOnly Property DotnetFrameworkConnectionString As String
        Get
            Dim sRtnConStr As String = String.Empty

            If FIsIntegratedSecurity Then
                sRtnConStr = String.Format("Server={0};Database={1};Trusted_Connection=True",
                                                InstanceName,
                                                DatabaseName)
            Else
                sRtnConStr = String.Format("Server={0};Database={1};User Id={2};Password={3}",
                                                InstanceName,
                                                DatabaseName,
                                                UserName,
                                                Password)
            End If

            Return sRtnConStr
        End Get
    End Property

    Public Sub New(ByVal paramConnectionString As String)
        FConnectionString = paramConnectionString
        ' Pieces without an = sign, such as an empty piece after a trailing semicolon, are skipped
        ' by the length check below.
        Dim arrElmt() As String = paramConnectionString.Split(";")
        For Each elmt In arrElmt
            Dim arrName() As String = elmt.Split("=")
            If arrName.Length < 2 Then
                Continue For
            End If
            Dim sName As String = arrName(0).ToLower
            ' Only the text between the first and second = is kept, so a value containing = is cut
            ' short, and values are not trimmed. Names compare case-insensitively, and a later
            ' duplicate overwrites an earlier one.
            Dim sVal As String = arrName(1)
            If arrName(0).ToLower = "mssql.net?server" Then
                FInstanceName = sVal
            ElseIf arrName(0).ToLower = "database" Then
                FDatabaseName = sVal
            ElseIf arrName(0).ToLower = "userid" Then
                FUserName = sVal
            ElseIf arrName(0).ToLower = "password" Then
                FPassword = sVal
            ElseIf arrName(0).ToLower = "integrated security" Then
                ' Only SSPI, in any case, switches integrated security on. Any other value, or no
                ' such pair at all, leaves it False.
                If sVal.ToUpper = "SSPI" Then
                    FIsIntegratedSecurity = True
                Else
                    FIsIntegratedSecurity = False
                End If
            End If
        Next
    End Sub

End Class
