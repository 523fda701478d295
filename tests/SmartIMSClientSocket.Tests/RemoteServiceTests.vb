Imports System.Net
Imports System.Net.Sockets
Imports RemObjects.DataAbstract.Server
Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports SmartIMSClientSocket.SmartIMSClientSocketLibrary

''' <summary>
''' Head office calls the client socket's hosted service: SmartIMSClientSocketService and
''' SmartMultiDBLoginService served on 127.0.0.1 the way cli00000_Load opens its channel, called
''' through the project's generated proxies.
''' </summary>
<Collection("SmartIMSClientSocket settings")>
Public Class RemoteServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Every channel and manager registered with this container is disposed with it in Dispose, the
    ''' server channel included.
    ''' </summary>
    Private ReadOnly FComponents As New System.ComponentModel.Container()
    Private ReadOnly FServerChannel As New IpHttpServerChannel(FComponents)
    Private ReadOnly FConnectionsFile As String
    ''' <summary>
    ''' The message object is shared by both proxies and by LoggedInSession, so its ClientID is the
    ''' session key the server looks up on every call these tests make.
    ''' </summary>
    Private ReadOnly FMessage As New BinMessage()
    Private ReadOnly FClientChannel As New IpHttpClientChannel()
    Private ReadOnly FService As ISmartIMSClientSocketService_Async

    ''' <summary>The session SmartMultiDBLoginService's ExecuteLogin opens for its caller once the connection opens.</summary>
    Private Class LoggedInSession
        Inherits SmartMultiDBLoginService

        ''' <summary>
        ''' Activating under the caller's ClientID and storing UserID and DAConnectionName gives the
        ''' server a logged-in session without a real login against SQL Server.
        ''' </summary>
        Public Sub New(ByVal ClientID As Guid, ByVal UserID As String, ByVal ConnectionName As String)
            Activate(ClientID)
            Session("UserID") = UserID
            Session("DAConnectionName") = ConnectionName
        End Sub
    End Class

    Public Sub New()
        Dim vSessionManager As New MemorySessionManager(FComponents)
        Dim vConnectionManager As New ConnectionManager(FComponents)
        FConnectionsFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, GetType(RemoteServiceTests).Assembly.GetName().Name & ".daConnections")
        ' POSDB points at a port where no SQL Server answers, so opening it fails, and Connect
        ' Timeout=2 keeps each failed attempt to about two seconds.
        File.WriteAllText(FConnectionsFile, String.Format("<Connections><Definitions><Definition><Name>POSDB</Name><ConnectionString>MSSQL.NET?Server=127.0.0.1,{0};Database=POS;UserID=sa;Password=pw;Connect Timeout=2</ConnectionString><Default>True</Default></Definition></Definitions></Connections>", FreePort()))
        ' The "bin" dispatcher must match the /bin path in TargetUrl, and both ends use
        ' BinMessage.
        FServerChannel.Dispatchers.Add(New MessageDispatcher("bin", New BinMessage()))
        FServerChannel.Port = FreePort()
        Configuration.Load()
        vSessionManager.Timeout = 10000
        ' The connections file is written before this Load, and the GetConnectionNames test
        ' expects the loaded names to be exactly POSDB.
        vConnectionManager.Load()
        FServerChannel.Open()
        FClientChannel.TargetUrl = String.Format("http://127.0.0.1:{0}/bin", FServerChannel.Port)
        ' The async proxy is read through .Result, so faults from the server arrive wrapped in
        ' AggregateException.
        FService = CoSmartIMSClientSocketServiceAsync.Create(FMessage, FClientChannel)
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so each test gets its
    ''' own channel and connections file.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FComponents.Dispose()
        File.Delete(FConnectionsFile)
    End Sub

    ''' <summary>
    ''' The call must throw. Nested AggregateExceptions are peeled down to the innermost exception,
    ''' so a .Result that fails returns the server's own message rather than the wrapper's.
    ''' </summary>
    Private Shared Function ErrorText(ByVal Call_ As Func(Of Object)) As String
        Dim vError As Exception = Assert.ThrowsAny(Of Exception)(Function() Call_())
        While TypeOf vError Is AggregateException
            vError = vError.InnerException
        End While
        Return vError.Message
    End Function

    <Fact>
    Public Sub HeadOffice_WithSession_GetsVersionAndConnectionNames()
        ' vSession is never read again; constructing it is what registers the session for
        ' FMessage.ClientID.
        Dim vSession As New LoggedInSession(FMessage.ClientID, "HQ", "POSDB")

        Assert.Equal("2024.3 Build 0008", FService.GetSystemVersionAsync().Result)
        Assert.Equal(New String() {"POSDB"}, FService.GetConnectionNamesAsync().Result)
    End Sub

    <Fact>
    Public Sub Login_NoSqlServerAnswers_RefusedAndServiceFindsNoSession()
        Dim vUserInfo As UserInfo = Nothing

        ' Login returns False because POSDB cannot be opened, and no session is left for this
        ' ClientID, so the next service call is refused.
        Assert.False(CoSmartMultiDBLoginService.Create(FMessage, FClientChannel).Login("HQ", "pw", "POSDB", vUserInfo))
        Assert.Contains("Session could not be found", ErrorText(Function() FService.GetSystemVersionAsync().Result))
    End Sub

    <Fact>
    Public Sub GetFileList_BeforeAnyFileIsPrepared_ListsNothing()
        Dim vSession As New LoggedInSession(FMessage.ClientID, "HQ", "POSDB")
        Dim vFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataSync")
        ' The folder is removed first so the call runs with no DataSync folder, and it must return
        ' an empty list rather than fail.
        If Directory.Exists(vFolder) Then Directory.Delete(vFolder, True)

        Assert.Empty(FService.GetFileListAsync().Result)
    End Sub

    <Fact>
    Public Sub DownloadFile_ServesDataSyncFilesAndRefusesNamesOutsideIt()
        Dim vSession As New LoggedInSession(FMessage.ClientID, "HQ", "POSDB")
        Dim vFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataSync")
        Directory.CreateDirectory(vFolder)
        File.WriteAllBytes(Path.Combine(vFolder, "tstart.zip"), New Byte() {1, 2, 3})
        Try
            Assert.Equal(New Byte() {1, 2, 3}, FService.DownloadFileAsync("tstart.zip").Result.ToArray())
            ' The name "..\SmartIMSClientSocket.dat" resolves to a path above DataSync, and the
            ' service must refuse it with that message instead of serving the file.
            Assert.Contains("outside the data sync folder", ErrorText(Function() FService.DownloadFileAsync("..\SmartIMSClientSocket.dat").Result))
        Finally
            ' The file is deleted even when an assertion fails, so later tests do not find it in
            ' DataSync.
            File.Delete(Path.Combine(vFolder, "tstart.zip"))
        End Try
    End Sub

End Class
