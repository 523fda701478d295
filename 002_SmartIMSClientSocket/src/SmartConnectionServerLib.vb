Imports RemObjects.SDK
Public Class SmartConnectionServerLib

#Region "Smart Connection Server Default Setting"
    Dim FServerURL As String
    Public Property ServerURL() As String
        Get
            Return FServerURL
        End Get
        Set(ByVal value As String)
            FServerURL = value
        End Set
    End Property
    Dim FServiceName As String
    Public Property ServiceName() As String
        Get
            Return FServiceName
        End Get
        Set(ByVal value As String)
            FServiceName = value
        End Set
    End Property
    Private FIsLoginSuccess As Boolean
    Public Property IsLoginSuccess() As Boolean
        Get
            Return FIsLoginSuccess
        End Get
        Set(ByVal value As Boolean)
            FIsLoginSuccess = value
        End Set
    End Property
    Private FLoginFailedMessage As String
    Public ReadOnly Property LoginFailedMessage() As String
        Get
            Return FLoginFailedMessage
        End Get
    End Property
#End Region

#Region "Smart Login Service Interface"
    Private FSmartLoginService As SmartIMSLibrary.ISmartMultiDBLoginService
    Public Property SmartLoginService() As SmartIMSLibrary.ISmartMultiDBLoginService
        Get
            Return FSmartLoginService
        End Get
        Set(ByVal value As SmartIMSLibrary.ISmartMultiDBLoginService)
            FSmartLoginService = value
        End Set
    End Property

    Private FSmartUserInfo As RemObjects.DataAbstract.Server.UserInfo
    Public Property SmartUserInfo() As RemObjects.DataAbstract.Server.UserInfo
        Get
            Return FSmartUserInfo
        End Get
        Set(ByVal value As RemObjects.DataAbstract.Server.UserInfo)
            FSmartUserInfo = value
        End Set
    End Property
#End Region

#Region "Default Smart Connection Server Variable"
    Private FSmartRemoteService As RemObjects.SDK.RemoteService
    Public Property SmartRemoteService() As RemObjects.SDK.RemoteService
        Get
            Return FSmartRemoteService
        End Get
        Set(ByVal value As RemObjects.SDK.RemoteService)
            FSmartRemoteService = value
        End Set
    End Property
    Private Shared FSmartClientChannel As IpHttpClientChannel
    Public Shared Property SmartClientChannel() As IpHttpClientChannel
        Get
            Return FSmartClientChannel
        End Get
        Set(ByVal value As IpHttpClientChannel)
            FSmartClientChannel = value
        End Set
    End Property
    Private FSmartBinDataStreamer As RemObjects.DataAbstract.Bin2DataStreamer
    Public Property SmartBinDataStreamer() As RemObjects.DataAbstract.Bin2DataStreamer
        Get
            Return FSmartBinDataStreamer
        End Get
        Set(ByVal value As RemObjects.DataAbstract.Bin2DataStreamer)
            FSmartBinDataStreamer = value
        End Set
    End Property
    Private FSmartMessage As RemObjects.SDK.BinMessage
    Public Property SmartMessage() As RemObjects.SDK.BinMessage
        Get
            Return FSmartMessage
        End Get
        Set(ByVal value As RemObjects.SDK.BinMessage)
            FSmartMessage = value
        End Set
    End Property
    Private FSmartRemoteAdapter As RemObjects.DataAbstract.RemoteDataAdapter
    Public Property SmartRemoteDataAdapter() As RemObjects.DataAbstract.RemoteDataAdapter
        Get
            Return FSmartRemoteAdapter
        End Get
        Set(ByVal value As RemObjects.DataAbstract.RemoteDataAdapter)
            FSmartRemoteAdapter = value
        End Set
    End Property
    Private FSmartDynamicSQL As SmartIMSLibrary.ISmartIMSService
    Public Property SmartDynamicSQL() As SmartIMSLibrary.ISmartIMSService
        Get
            Return FSmartDynamicSQL
        End Get
        Set(ByVal value As SmartIMSLibrary.ISmartIMSService)
            FSmartDynamicSQL = value
        End Set
    End Property

#End Region

    Public Sub New()
        If ServerURL = String.Empty Then
            ServerURL = "http://127.0.0.1:8000/bin"
        End If
        If ServiceName = String.Empty Then
            ServiceName = "SmartIMSService"
        End If

#Region "SmartConnectionServer variable settings"
        'Set up the Service
        FSmartRemoteService = New RemoteService ' create a new RemoteService object. This is used by the Adapter

        'Set up the protocol stack
        FSmartClientChannel = New IpHttpClientChannel ' create a new HTTPChannel that we will use to send the request
        FSmartMessage = New BinMessage ' create a new Rodl message (the message knows how to serialize itself.)

        'Set up the DataStremaer
        FSmartBinDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer

        'Set options
        With FSmartClientChannel
            .TargetUrl = ServerURL
            .UseConnectionPooling = True
            .Timeout = 900
            .TimeoutEnabled = True
            .KeepAlive = True
        End With

        'Set options
        With FSmartMessage
            .UseCompression = True 'use compression
            .EnforceMaxMessageSize = False
            .MaxMessageSize = 924288000
            .MaxDecompressedMessageSize = 924288000
        End With

        'Set up the Service
        With FSmartRemoteService
            .ServiceName = ServiceName
            .Channel = FSmartClientChannel
            .Message = FSmartMessage
        End With

        'Set up the Adapter
        'Adapter is provided by the SmartProvider this will be our data streaming agent
        FSmartRemoteAdapter = New RemObjects.DataAbstract.RemoteDataAdapter
        With FSmartRemoteAdapter
            .RemoteService = FSmartRemoteService
            .DataStreamer = FSmartBinDataStreamer
            .DynamicSelect = True
        End With
        FSmartDynamicSQL = SmartIMSLibrary.CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)

        'Service Interface for Manual DB Stream
        FSmartLoginService = SmartIMSLibrary.CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)

#End Region

    End Sub

    ''' <summary>
    ''' Wizard not refer to Smart Client Embedded DB Connection String
    ''' </summary>
    Public Sub New(ByVal sTargetURL As String, ByVal sServiceName As String, ByVal paramUserName As String, ByVal paramUserPassword As String, ByVal paramDatabaseName As String)

        ServerURL = sTargetURL
        ServiceName = sServiceName

        'Set up the Service
        FSmartRemoteService = New RemoteService ' create a new RemoteService object. This is used by the Adapter

        'Set up the protocol stack
        FSmartClientChannel = New IpHttpClientChannel ' create a new HTTPChannel that we will use to send the request
        FSmartMessage = New BinMessage ' create a new Rodl message (the message knows how to serialize itself.)

        'Set up the DataStremaer
        FSmartBinDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer

        'Set options
        With FSmartClientChannel
            .TargetUrl = ServerURL
            .UseConnectionPooling = True
            .Timeout = 900
            .TimeoutEnabled = True
            .KeepAlive = True
        End With

        'Set options
        With FSmartMessage
            .UseCompression = True 'use compression
            .EnforceMaxMessageSize = False
            .MaxMessageSize = 924288000
            .MaxDecompressedMessageSize = 924288000
        End With

        'Set up the Service
        With FSmartRemoteService
            .ServiceName = ServiceName
            .Channel = FSmartClientChannel
            .Message = FSmartMessage
        End With

        'Set up the Adapter
        'Adapter is provided by the SmartProvider this will be our data streaming agent
        FSmartRemoteAdapter = New RemObjects.DataAbstract.RemoteDataAdapter
        With FSmartRemoteAdapter
            .RemoteService = FSmartRemoteService
            .DataStreamer = FSmartBinDataStreamer
            .DynamicSelect = True
        End With
        FSmartDynamicSQL = SmartIMSLibrary.CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)

        'Service Interface for Manual DB Stream
        FSmartLoginService = SmartIMSLibrary.CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)

        FSmartUserInfo = New RemObjects.DataAbstract.Server.UserInfo()
        Dim smartSecKey As SmartAccLibrary.SmartAcc.Security.SmartAccSecurity = New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)

        FLoginFailedMessage = String.Empty
        Try
            FIsLoginSuccess = FSmartLoginService.Login(paramUserName, smartSecKey.Encrypt(paramUserPassword), paramDatabaseName, FSmartUserInfo)
        Catch ex As Exception
            FLoginFailedMessage = ex.Message
            FIsLoginSuccess = False
        End Try
    End Sub

    Public Function DBGetTableFromSQL(ByVal sTableName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList, Optional ByVal iMaxRecords As Integer = -1) As DataTable
        Dim dt As DataTable
        dt = New DataTable(sTableName)
        Try
            'TimeOut : Remoting Object  >> Channel Properties Timeout Property change with amount difference
            Dim dataStream As RemObjects.SDK.Types.Binary
            dataStream = SmartDynamicSQL.CustomSQLGetData(sSQL, True, iMaxRecords)
            FSmartBinDataStreamer.ReadDataTable(dataStream, "SQLResult", dt, True, True)
        Catch ex As Exception
            eRsc.Add("DBGetTableFromSQL Exception with message: " & ex.Message)
        End Try

        Return dt
    End Function

    Public Function DBGetDatasetFromSQL(ByVal paramDatasetName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As DataSet
        Dim ds As DataSet
        ds = New DataSet(paramDatasetName)
        Try
            'TimeOut : Remoting Object  >> Channel Properties Timeout Property change with amount difference
            Dim dataStream As RemObjects.SDK.Types.Binary
            dataStream = SmartDynamicSQL.CustomSQLGetDataset(sSQL)
            If Not (dataStream Is Nothing) Then
                ds.ReadXml(dataStream, XmlReadMode.ReadSchema)
            End If
        Catch ex As Exception
            eRsc.Add("DBGetDatasetFromSQL Exception with message: " & ex.Message)
        End Try

        Return ds
    End Function

    Public Function DBExecuteSQL(ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As Integer
        'SmartServiceCustomSQLExecuteCommand
        Dim iRowAffected As Integer
        Try
            'TimeOut : Remoting Object  >> Channel Properties Timeout Property change with amount difference
            iRowAffected = SmartDynamicSQL.CustomSQLExecuteCommand(sSQL)
        Catch ex As Exception
            eRsc.Add("DBExecuteSQL Exception with message: " & ex.Message)
        End Try
        Return iRowAffected
    End Function


End Class
