''' <summary>
''' This class parse connection string in String Format to Components Information:
''' - Server Name
''' - Database Name
''' - Is Integrated Security
'''    SSPI - Windows Authenticated
'''    Other - Username and Password Required
''' - User Name Value if FIsIntegratedSecurity is false
''' - User Password Value if FIsIntegratedSecurity is false
''' </summary>
Public Class SmartDBInfo

    ''' <summary>
    ''' Raw text passed to New, kept unchanged; every other field is parsed from it once, in the
    ''' constructor.
    ''' </summary>
    Private FConnectionString As String
    Public ReadOnly Property ConnectionString() As String
        Get
            Return FConnectionString
        End Get
    End Property
    ''' <summary>
    ''' Stays Nothing unless a "mssql.net?server" key is found; the database, user name and password
    ''' fields likewise stay Nothing without their keys.
    ''' </summary>
    Private FInstanceName As String
    Public ReadOnly Property InstanceName() As String
        Get
            Return FInstanceName
        End Get
    End Property
    Private FDatabaseName As String
    Public ReadOnly Property DatabaseName() As String
        Get
            Return FDatabaseName
        End Get
    End Property
    ''' <summary>
    ''' False by default and when the key is missing; only the value SSPI, in any letter case, makes
    ''' it True.
    ''' </summary>
    Private FIsIntegratedSecurity As Boolean
    Public ReadOnly Property IsIntegratedSecurity() As Boolean
        Get
            Return FIsIntegratedSecurity
        End Get
    End Property
    Private FUserName As String
    Public ReadOnly Property UserName() As String
        Get
            Return FUserName
        End Get
    End Property
    Private FPassword As String
    Public ReadOnly Property Password() As String
        Get
            Return FPassword
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt on each read from the parsed fields, not from the raw text. With integrated
    ''' security, instance A and database B give "Server=A;Database=B;Trusted_Connection=True".
    ''' Otherwise the user id and password are appended instead, and Nothing values come out as
    ''' empty text.
    ''' </summary>
    Public ReadOnly Property DotnetFrameworkConnectionString() As String
        Get
            Dim paramConnectionString As String = String.Empty
            If FIsIntegratedSecurity Then
                paramConnectionString = String.Format("Server={0};Database={1};Trusted_Connection=True", InstanceName, DatabaseName)
            Else
                paramConnectionString = String.Format("Server={0};Database={1};User Id={2};Password={3}", InstanceName, DatabaseName, UserName, Password)
            End If
            Return paramConnectionString
        End Get
    End Property
    Public Sub New(ByVal paramConnectionString As String)
        FConnectionString = paramConnectionString
        Dim pcsmultiple() As String
        ' CChar keeps only the first character, so the text is split on ';' alone, and a space
        ' after a semicolon stays at the front of the next key.
        pcsmultiple = ConnectionString.Split(CChar("; "))
        Dim pcssingle As String
        For Each pcssingle In pcsmultiple
            Dim pcssingletuple() As String
            ' Only the first two pieces are used, so a value that itself holds '=' is cut off:
            ' "password=a=b" yields "a".
            pcssingletuple = pcssingle.Split(CChar("="))
            ' Pieces with no '=', such as the empty piece after a trailing ';', are skipped.
            If pcssingletuple.Length < 2 Then Continue For
            Dim left As String = pcssingletuple(0).ToLower
            Dim right As String = pcssingletuple(1)
            '"mssql.net?server=tcp:
            If pcssingletuple(0).ToLower = "mssql.net?server" Then
                'server setting
                FInstanceName = right
            ElseIf pcssingletuple(0).ToLower = "database" Then
                'database name
                FDatabaseName = right
            ElseIf pcssingletuple(0).ToLower = "userid" Then
                'user name
                FUserName = right
            ElseIf pcssingletuple(0).ToLower = "password" Then
                'password
                FPassword = right
            ElseIf pcssingletuple(0).ToLower = "integrated security" Then
                'integrated security
                If right.ToUpper = "SSPI" Then
                    FIsIntegratedSecurity = True
                Else
                    FIsIntegratedSecurity = False
                End If
            End If
        Next
    End Sub


End Class
