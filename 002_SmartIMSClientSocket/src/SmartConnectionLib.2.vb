Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.IO
Imports SmartAccLibrary
Imports RemObjects
Imports RemObjects.SDK
''' <summary>
''' Keeps one shared set of RemObjects client objects (HTTP channel, binary message, remote service,
''' data adapter and two service proxies) that the constructor wires together. The constructors are
''' Protected, so callers get the object through Instance or ResetInstance.
''' </summary>
Public Class SmartConnectionLib
#Region "internal class variable"
    ''' <summary>
    ''' Cached object handed out by Instance; ResetInstance replaces it when IsNew is True or when
    ''' nothing is cached yet.
    ''' </summary>
    Private Shared FInstance As SmartConnectionLib
    Private FServerURL As String
    Private FServiceName As String
    Private FSmartRemoteService As RemoteService
    ''' <summary>
    ''' Unlike the other fields this one is Shared, so every construction overwrites it and
    ''' ResetInstance reconfigures it in place; all objects of this class therefore use the most
    ''' recently configured channel.
    ''' </summary>
    Private Shared FSmartClientChannel As IpHttpClientChannel
    Private FSmartMessage As BinMessage
    Private FSmartBinDataStreamer As DataAbstract.Bin2DataStreamer
    Private FSmartRemoteAdapter As DataAbstract.RemoteDataAdapter
    Private FSmartDynamicSQL As SmartIMSLibrary.ISmartIMSService
    Private FSmartLoginService As SmartIMSLibrary.ISmartMultiDBLoginService
    Private FSmartUserInfo As DataAbstract.Server.UserInfo
#End Region



#Region "public property variables"
    Public Property ServerURL() As String
        Get
            Return FServerURL
        End Get
        Set(value As String)
            FServerURL = value
        End Set
    End Property
    Public Property ServiceName() As String
        Get
            Return FServiceName
        End Get
        Set(value As String)
            FServiceName = value
        End Set
    End Property

    Public Property SmartLoginService() As SmartIMSLibrary.ISmartMultiDBLoginService
        Get
            Return FSmartLoginService
        End Get
        Set(value As SmartIMSLibrary.ISmartMultiDBLoginService)
            FSmartLoginService = value
        End Set
    End Property
    Public Property SmartUserInfo() As DataAbstract.Server.UserInfo
        Get
            Return FSmartUserInfo
        End Get
        Set(value As DataAbstract.Server.UserInfo)
            FSmartUserInfo = value
        End Set
    End Property
    Public Property SmartRemoteService() As RemoteService
        Get
            Return FSmartRemoteService
        End Get
        Set(value As RemoteService)
            FSmartRemoteService = value
        End Set
    End Property
    Public Shared Property SmartClientChannel() As IpHttpClientChannel
        Get
            Return FSmartClientChannel
        End Get
        Set(value As IpHttpClientChannel)
            FSmartClientChannel = value
        End Set
    End Property

    Public Property SmartBinDataStreamer() As DataAbstract.Bin2DataStreamer
        Get
            Return FSmartBinDataStreamer
        End Get
        Set(value As DataAbstract.Bin2DataStreamer)
            FSmartBinDataStreamer = value
        End Set
    End Property
    Public Property SmartMessage() As BinMessage
        Get
            Return FSmartMessage
        End Get
        Set(value As BinMessage)
            FSmartMessage = value
        End Set
    End Property
    Public Property SmartRemoteDataAdapter() As DataAbstract.RemoteDataAdapter
        Get
            Return FSmartRemoteAdapter
        End Get
        Set(value As DataAbstract.RemoteDataAdapter)
            FSmartRemoteAdapter = value
        End Set
    End Property
    Public Property SmartDynamicSQL() As SmartIMSLibrary.ISmartIMSService
        Get
            Return FSmartDynamicSQL
        End Get
        Set(value As SmartIMSLibrary.ISmartIMSService)
            FSmartDynamicSQL = value
        End Set
    End Property
#End Region

#Region "Constructor"
    Protected Sub New()
        ' On a fresh object ServerURL is Nothing, and VB string "=" treats Nothing as equal to
        ' String.Empty, so both defaults are applied here.
        If ServerURL = String.Empty Then ServerURL = "http://127.0.0.1:8000/bin"
        If ServiceName = String.Empty Then ServiceName = "SmartIMSService"

        ' The channel, message, service and adapter are created first and then linked below; the
        ' proxies at the end need the message and channel to exist already.
        FSmartRemoteService = New RemoteService
        FSmartClientChannel = New IpHttpClientChannel
        FSmartMessage = New BinMessage

        FSmartBinDataStreamer = New DataAbstract.Bin2DataStreamer
        FSmartRemoteAdapter = New DataAbstract.RemoteDataAdapter

        With FSmartClientChannel
            .TargetUrl = ServerURL
            .Timeout = 900
            .TimeoutEnabled = True
            .KeepAlive = True
            ' The scheme is detected from the first five characters, lowercased: "https" turns TLS
            ' on and pooling off, and any other prefix is treated as plain HTTP. A URL shorter
            ' than five characters makes Substring throw ArgumentOutOfRangeException.
            If ServerURL.Substring(0, 5).ToLower().Equals("https") Then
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
        ' The remote service and the adapter share the same channel and message objects, so
        ' changing the channel later (as ResetInstance does) affects every call made through them.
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
        ' Both proxies are bound to the same message and channel; the next line reads them through
        ' the properties, which return these same fields.
        FSmartDynamicSQL = SmartIMSClientSocket.SmartIMSLibrary.CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)
        FSmartLoginService = SmartIMSLibrary.CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)
    End Sub

    ''' <summary>
    ''' Does the same wiring as the default constructor but applies no defaults, so a Nothing or
    ''' too-short URL fails at the Substring scheme check.
    ''' </summary>
    Protected Sub New(ByVal sTargetURL As String, ByVal sServiceName As String)
        ServerURL = sTargetURL
        ServiceName = sServiceName

        FSmartRemoteService = New RemoteService
        FSmartClientChannel = New IpHttpClientChannel
        FSmartMessage = New BinMessage

        FSmartBinDataStreamer = New DataAbstract.Bin2DataStreamer
        FSmartRemoteAdapter = New DataAbstract.RemoteDataAdapter

        With FSmartClientChannel
            .TargetUrl = ServerURL
            .Timeout = 900
            .TimeoutEnabled = True
            .KeepAlive = True
            If ServerURL.Substring(0, 5).ToLower().Equals("https") Then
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
        FSmartDynamicSQL = SmartIMSClientSocket.SmartIMSLibrary.CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)
        FSmartLoginService = SmartIMSLibrary.CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)
    End Sub
#End Region

#Region "Singleton Instance"
    ''' <summary>
    ''' The first call builds the object with the default URL and service name; later calls return
    ''' whatever is cached, including an object set up by ResetInstance.
    ''' </summary>
    Public Shared Function Instance() As SmartConnectionLib
        If FInstance Is Nothing Then
            FInstance = New SmartConnectionLib
        End If
        Return FInstance
    End Function
    Public Shared Function ResetInstance(ByVal sTargetURL As String, ByVal sServiceName As String, Optional IsNew As Boolean = False) As SmartConnectionLib
        If IsNew = True AndAlso FInstance IsNot Nothing Then FInstance = Nothing
        If FInstance Is Nothing Then
            FInstance = New SmartConnectionLib(sTargetURL, sServiceName)
        Else
            FInstance.ServerURL = sTargetURL
            FInstance.ServiceName = sServiceName
            With FSmartClientChannel
                .TargetUrl = sTargetURL
                If sTargetURL.Substring(0, 5).ToLower().Equals("https") Then
                    .UseConnectionPooling = False
                    .SslOptions.UseTls = True
                    .SslOptions.Enabled = True
                Else
                    .UseConnectionPooling = True
                    .SslOptions.UseTls = False
                    .SslOptions.Enabled = False
                End If
            End With
        End If
        Return FInstance
    End Function
#End Region


    ''' <summary>
    ''' Each call builds a new SmartConnectionServerLib from the cached Instance's URL and service
    ''' name and the last credentials and database kept by SmartClientEmbeddedDB. It then asks it
    ''' for CustomSQLGetData with iMaxRecords (-1 by default) and reads the "SQLResult" table from
    ''' the returned binary into a table named sTableName. On any exception the message is added to
    ''' eRsc and the empty table is still returned, so callers must check eRsc.
    ''' </summary>
    Public Function DBGetTableFromSQL(ByVal sTableName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList, Optional ByVal iMaxRecords As Integer = -1) As DataTable
        Dim dtTemp As New DataTable(sTableName)

        Try
            Dim SmartConnectionServerLib As SmartConnectionServerLib = New SmartConnectionServerLib(Instance.ServerURL, Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            Dim lsTemp As RemObjects.SDK.Types.Binary = SmartConnectionServerLib.SmartDynamicSQL.CustomSQLGetData(sSQL, True, iMaxRecords)
            SmartBinDataStreamer.ReadDataTable(lsTemp, "SQLResult", dtTemp, True, True)
        Catch ex As Exception
            eRsc.Add("DBGetTableFromSQL Exception with message: " + ex.Message)
        End Try
        Return dtTemp
    End Function
    ''' <summary>
    ''' Works like DBGetTableFromSQL but loads the returned binary as XML with its schema; a Nothing
    ''' result leaves the named DataSet empty.
    ''' </summary>
    Public Function DBGetDatasetFromSQL(ByVal paramDatasetName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As DataSet
        Dim dtsTemp As New DataSet(paramDatasetName)
        Try
            Dim SmartConnectionServerLib As SmartConnectionServerLib = New SmartConnectionServerLib(Instance.ServerURL, Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            Dim lsTemp As RemObjects.SDK.Types.Binary = SmartConnectionServerLib.SmartDynamicSQL.CustomSQLGetDataset(sSQL)
            If Not lsTemp Is Nothing Then dtsTemp.ReadXml(lsTemp, XmlReadMode.ReadSchema)
        Catch ex As Exception
            eRsc.Add("DBGetDatasetFromSQL Exception with message: " + ex.Message)
        End Try
        Return dtsTemp
    End Function
    ''' <summary>
    ''' Calls this object's own proxy directly rather than creating a SmartConnectionServerLib. iRow
    ''' starts at 0, so on an exception the method returns 0, which callers can only tell apart from
    ''' "no rows affected" by checking eRsc.
    ''' </summary>
    Public Function DBExecuteSQL(ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As Integer
        Dim iRow As Integer
        Try
            iRow = SmartDynamicSQL.CustomSQLExecuteCommand(sSQL)
        Catch ex As Exception
            eRsc.Add("DBExecuteSQL Exception with message: " + ex.Message)
        End Try
        Return iRow
    End Function
End Class
