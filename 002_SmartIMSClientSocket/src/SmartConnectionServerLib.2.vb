''' <summary>
''' Builds a client for a remote SmartIMS service over RemObjects SDK. Each constructor wires one
''' HTTP channel, one compressed binary message, a remote service, a Data Abstract remote data
''' adapter with a Bin2 streamer, and two typed service proxies that share that channel and message.
''' The five-argument constructor also logs in at once and records the outcome in IsLoginSuccess and
''' LoginFailedMessage instead of throwing. The DB methods send SQL text through the SmartIMS proxy
''' and turn the binary replies into DataTable or DataSet objects, collecting errors in the caller's
''' SmartAccErrMsgList. The channel field is Shared, so every new instance replaces the one exposed
''' through SmartClientChannel.
''' </summary>
Public Class SmartConnectionServerLib

    Private FServerURL As String
    Private FServiceName As String
    Private FIsLoginSuccess As Boolean
    Private FLoginFailedMessage As String

    Private FSmartRemoteService As RemObjects.SDK.RemoteService
    ''' <summary>
    ''' Shared across all instances: each constructor overwrites it, so SmartClientChannel returns
    ''' the channel of the most recently built instance. Services and proxies built earlier keep the
    ''' channel object they were handed when created.
    ''' </summary>
    Shared FSmartClientChannel As RemObjects.SDK.IpHttpClientChannel
    Private FSmartMessage As RemObjects.SDK.BinMessage
    Private FSmartBinDataStreamer As RemObjects.DataAbstract.Bin2DataStreamer
    Private FSmartRemoteAdapter As RemObjects.DataAbstract.RemoteDataAdapter
    ''' <summary>
    ''' The CustomSQL methods of this proxy carry all the SQL traffic of the DB methods below.
    ''' </summary>
    Private FSmartDynamicSQL As SmartIMSClientSocket.SmartIMSLibrary.ISmartIMSService

    Private FSmartLoginService As SmartIMSLibrary.ISmartMultiDBLoginService
    ''' <summary>
    ''' Filled through the login call in the five-argument constructor; it stays Nothing after the
    ''' parameterless constructor.
    ''' </summary>
    Private FSmartUserInfo As RemObjects.DataAbstract.Server.UserInfo

    Public Property ServerURL As String
        Get
            Return FServerURL
        End Get
        Set(ByVal Value As String)
            FServerURL = Value
        End Set
    End Property

    Public Property ServiceName As String
        Get
            Return FServiceName
        End Get
        Set(ByVal Value As String)
            FServiceName = Value
        End Set
    End Property

    Public Property IsLoginSuccess As Boolean
        Get
            Return FIsLoginSuccess
        End Get
        Set(ByVal Value As Boolean)
            FIsLoginSuccess = Value
        End Set
    End Property

    Public ReadOnly Property LoginFailedMessage As String
        Get
            Return FLoginFailedMessage
        End Get
    End Property

    Public Property SmartLoginService As SmartIMSLibrary.ISmartMultiDBLoginService
        Get
            Return FSmartLoginService
        End Get
        Set(ByVal value As SmartIMSLibrary.ISmartMultiDBLoginService)
            FSmartLoginService = value
        End Set
    End Property

    Public Property SmartUserInfo As RemObjects.DataAbstract.Server.UserInfo
        Get
            Return FSmartUserInfo
        End Get
        Set(ByVal value As RemObjects.DataAbstract.Server.UserInfo)
            FSmartUserInfo = value
        End Set
    End Property

    Public Property SmartRemoteService As RemObjects.SDK.RemoteService
        Get
            Return FSmartRemoteService
        End Get
        Set(ByVal value As RemObjects.SDK.RemoteService)
            FSmartRemoteService = value
        End Set
    End Property

    Public Shared Property SmartClientChannel As RemObjects.SDK.IpHttpClientChannel
        Get
            Return FSmartClientChannel
        End Get
        Set(ByVal value As RemObjects.SDK.IpHttpClientChannel)
            FSmartClientChannel = value
        End Set
    End Property

    Public Property SmartBinDataStreamer As RemObjects.DataAbstract.Bin2DataStreamer
        Get
            Return FSmartBinDataStreamer
        End Get
        Set(ByVal value As RemObjects.DataAbstract.Bin2DataStreamer)
            FSmartBinDataStreamer = value
        End Set
    End Property

    Public Property SmartMessage As RemObjects.SDK.BinMessage
        Get
            Return FSmartMessage
        End Get
        Set(ByVal value As RemObjects.SDK.BinMessage)
            FSmartMessage = value
        End Set
    End Property

    Public Property SmartRemoteDataAdapter As RemObjects.DataAbstract.RemoteDataAdapter
        Get
            Return FSmartRemoteAdapter
        End Get
        Set(ByVal value As RemObjects.DataAbstract.RemoteDataAdapter)
            FSmartRemoteAdapter = value
        End Set
    End Property

    Public Property SmartDynamicSQL As SmartIMSClientSocket.SmartIMSLibrary.ISmartIMSService
        Get
            Return FSmartDynamicSQL
        End Get
        Set(ByVal value As SmartIMSClientSocket.SmartIMSLibrary.ISmartIMSService)
            FSmartDynamicSQL = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the same object graph as the five-argument constructor, but with a built-in URL and
    ''' service name and without logging in, so IsLoginSuccess stays False until it is set.
    ''' </summary>
    Public Sub New()

        ' On a fresh instance both backing fields are Nothing, and VB's = treats Nothing as equal
        ' to String.Empty, so these defaults are always applied here.
        If ServerURL = String.Empty Then
            ServerURL = "http://127.0.0.1:8000/bin"
        End If

        If ServiceName = String.Empty Then
            ServiceName = "SmartIMSService"
        End If

        ' The objects must exist before the With blocks below link them to one another. The
        ' proxies are created last because they need the configured message and channel.
        FSmartRemoteService = New RemObjects.SDK.RemoteService()
        FSmartClientChannel = New RemObjects.SDK.IpHttpClientChannel()
        FSmartMessage = New RemObjects.SDK.BinMessage()
        FSmartBinDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer()
        FSmartRemoteAdapter = New RemObjects.DataAbstract.RemoteDataAdapter()

        With FSmartClientChannel
            .TargetUrl = ServerURL
            .Timeout = 900 'set 15 minutes timeout
            .TimeoutEnabled = True
            .KeepAlive = True

            ' Requires a URL of at least five characters. A scheme starting with https in any case
            ' turns TLS on and connection pooling off; any other URL keeps pooling and disables
            ' SSL.
            If ServerURL.Substring(0, 5).ToLower.Equals("https") Then
                .UseConnectionPooling = False
                .SslOptions.UseTls = True
                .SslOptions.Enabled = True
            Else
                .UseConnectionPooling = True
                .SslOptions.UseTls = False
                .SslOptions.Enabled = False
            End If

        End With

        ' Every call through this message is compressed. EnforceMaxMessageSize is False, and the
        ' raw and decompressed size limits are given the same value.
        With FSmartMessage
            .UseCompression = True
            .EnforceMaxMessageSize = False
            .MaxMessageSize = 924288000
            .MaxDecompressedMessageSize = 924288000
        End With

        ' The remote service ties the service name to this channel and message, and the adapter
        ' below goes through it.
        With FSmartRemoteService
            .ServiceName = ServiceName
            .Channel = FSmartClientChannel
            .Message = FSmartMessage
        End With

        ' The adapter has DynamicSelect on and reads results through the same Bin2 streamer that
        ' DBGetTableFromSQL uses.
        With FSmartRemoteAdapter
            .RemoteService = FSmartRemoteService
            .DataStreamer = FSmartBinDataStreamer
            .DynamicSelect = True
        End With

        ' Both proxies are created on the same message and channel objects, because the properties
        ' on the next line return these fields. They therefore share the TLS, timeout and
        ' compression settings made above.
        FSmartDynamicSQL = SmartIMSLibrary.CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)
        FSmartLoginService = SmartIMSLibrary.CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)

    End Sub

    ''' <summary>
    ''' Connects to sTargetURL under sServiceName and wires everything as the parameterless
    ''' constructor does, then logs in to paramDatabaseName. A failed login does not throw out of
    ''' the constructor, so the caller must check IsLoginSuccess.
    ''' </summary>
    Public Sub New(ByVal sTargetURL As String,
                   ByVal sServiceName As String,
                   ByVal paramUserName As String,
                   ByVal paramUserPassword As String,
                   ByVal paramDatabaseName As String)
        ServerURL = sTargetURL
        ServiceName = sServiceName
        FSmartRemoteService = New RemObjects.SDK.RemoteService()
        FSmartClientChannel = New RemObjects.SDK.IpHttpClientChannel()
        FSmartMessage = New RemObjects.SDK.BinMessage()
        FSmartBinDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer()
        FSmartRemoteAdapter = New RemObjects.DataAbstract.RemoteDataAdapter()

        With FSmartClientChannel
            .TargetUrl = ServerURL
            .Timeout = 900 'set 15 minutes timeout
            .TimeoutEnabled = True
            .KeepAlive = True

            If ServerURL.Substring(0, 5).ToLower.Equals("https") Then
                .UseConnectionPooling = False
                .SslOptions.UseTls = True
                .SslOptions.Enabled = True
            Else
                .UseConnectionPooling = True
                .SslOptions.UseTls = False
                .SslOptions.Enabled = False
            End If

        End With

        With FSmartMessage
            .UseCompression = True
            .EnforceMaxMessageSize = False
            .MaxMessageSize = 924288000
            .MaxDecompressedMessageSize = 924288000
        End With

        With FSmartRemoteService
            .ServiceName = ServiceName
            .Channel = FSmartClientChannel
            .Message = FSmartMessage
        End With

        With FSmartRemoteAdapter
            .RemoteService = FSmartRemoteService
            .DataStreamer = FSmartBinDataStreamer
            .DynamicSelect = True
        End With

        FSmartDynamicSQL = SmartIMSLibrary.CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)
        FSmartLoginService = SmartIMSLibrary.CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)

        ' The empty UserInfo is passed to Login as its fourth argument and is kept in
        ' SmartUserInfo afterwards.
        FSmartUserInfo = New RemObjects.DataAbstract.Server.UserInfo()
        ' The password is not passed as typed. It is encrypted with a SmartAccSecurity built from
        ' the key and IV constants of SmartAccSecureKey before Login is called.
        Dim smartAccSecurity As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)
        FLoginFailedMessage = String.Empty
        ' Any exception from encryption or from the remote call becomes LoginFailedMessage, with
        ' IsLoginSuccess set to False. A Login that returns False without throwing leaves
        ' LoginFailedMessage empty.
        Try
            FIsLoginSuccess = FSmartLoginService.Login(paramUserName, smartAccSecurity.Encrypt(paramUserPassword), paramDatabaseName, FSmartUserInfo)
        Catch ex As Exception
            FLoginFailedMessage = ex.Message
            FIsLoginSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Runs sSQL on the server through CustomSQLGetData, passing True and iMaxRecords (default -1).
    ''' The binary result is streamed, read as the table named SQLResult, into a new DataTable named
    ''' sTableName. On any exception the message is appended to eRsc and the table is still
    ''' returned, so callers must check eRsc rather than wait for an exception.
    ''' </summary>
    Public Function DBGetTableFromSQL(ByVal sTableName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList, Optional ByVal iMaxRecords As Integer = -1) As DataTable
        Dim rtnData As New DataTable(sTableName)
        Try
            Dim bData As RemObjects.SDK.Types.Binary = FSmartDynamicSQL.CustomSQLGetData(sSQL, True, iMaxRecords)
            FSmartBinDataStreamer.ReadDataTable(bData, "SQLResult", rtnData, True, True)
        Catch ex As Exception
            eRsc.Add("DBGetTableFromSQL Exception with message: " & ex.Message)
        End Try

        Return rtnData
    End Function

    ''' <summary>
    ''' Builds a DataSet from XML in the binary reply, read with ReadSchema so the schema comes with
    ''' the data. A Nothing reply gives an empty DataSet named paramDatasetName and adds no error;
    ''' exceptions go to eRsc.
    ''' </summary>
    Public Function DBGetDatasetFromSQL(ByVal paramDatasetName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As DataSet
        Dim rtnData As New DataSet(paramDatasetName)
        Try
            Dim bData As RemObjects.SDK.Types.Binary = FSmartDynamicSQL.CustomSQLGetDataset(sSQL)
            If Not IsNothing(bData) Then
                rtnData.ReadXml(bData, System.Data.XmlReadMode.ReadSchema)
            End If
        Catch ex As Exception
            eRsc.Add("DBGetDatasetFromSQL Exception with message: " & ex.Message)
        End Try
        Return rtnData
    End Function

    ''' <summary>
    ''' Returns the Integer from CustomSQLExecuteCommand. When the call throws, the message goes to
    ''' eRsc and the function falls off its end, returning 0, the Integer default. Without checking
    ''' eRsc, the caller cannot tell this from a real result of 0.
    ''' </summary>
    Public Function DBExecuteSQL(ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As Integer
        Try
            Return FSmartDynamicSQL.CustomSQLExecuteCommand(sSQL)
        Catch ex As Exception
            eRsc.Add("DBExecuteSQL Exception with message: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For callers without an error list: the command result is dropped, and the function returns
    ''' String.Empty on success or the exception message on failure.
    ''' </summary>
    Public Function DBExecuteSQLWithExceptionMsg(ByVal sSQL As String) As String
        Try
            Dim iCnt As Integer = FSmartDynamicSQL.CustomSQLExecuteCommand(sSQL)
            Return String.Empty
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Class
