Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports SmartAccLibrary

''' <summary>
''' The client socket's start path: the settings file the setup screens save and cli00000_Load
''' reads, the POS and head-office connections built from it, batch command files, the activity
''' log; then the rules they rest on.
''' </summary>
<Collection("SmartIMSClientSocket settings")>
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' Setup and rules of the start path share this class's snapshot and restore.
    ''' </summary>
    Private ReadOnly FAppDir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Settings file bytes taken before each test and written back in Dispose.
    ''' </summary>
    Private ReadOnly FShippedDat As Byte()

    Public Sub New()
        FShippedDat = File.ReadAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile)
    End Sub

    ''' <summary>
    ''' Restores the file first, then reloads the singleton, so the next test does not see saved
    ''' values from this one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile, FShippedDat)
        SmartClientEmbeddedDB.Instance.RefreshProperty()
    End Sub

    ''' <summary>Saves the settings in the order cli20040SetupWizard's steps do, then re-reads them.</summary>
    Private Shared Sub SaveSetup(ByVal HQPort As Integer, ByVal POSPort As Integer, ByVal EnableLogFile As String)
        ' Each write goes to the settings file in wizard order. RefreshProperty at the end reloads
        ' the singleton, so callers read back what was written.
        With SmartClientEmbeddedDB.Instance
            .WritePropertyServerRegisterDetail("i-Center", "http", "127.0.0.1", HQPort.ToString())
            .WritePropertyServerConnectionDetail("i-Center", "HQDB", "admin", "secret", EnableLogFile, "cli40040DownloadUpload")
            ' Saved here with Asynchronous Processing. The POS client test below shows the client
            ' building its string with MultipleActiveResultSets instead.
            .WritePropertyPOSConnectionDetail("127.0.0.1," & POSPort, "POS", "sa", "pw", "N", String.Format("Data Source=127.0.0.1,{0};Initial Catalog=POS;Persist Security Info=True;User ID=sa;Password=pw;Asynchronous Processing = True", POSPort))
            .WritePropertyPOSRunScript("N")
            .WritePropertyClientSocketRegistrationDetail("CS01", "CS01", "T01", "LOC01", "18099", False)
            .RefreshProperty()
        End With
    End Sub

#Region "Start path"
    <Fact>
    Public Sub ShippedSettings_ReadWithDefaultsForColumnsTheyLack()
        ' Reloads the shipped file just restored by the constructor's snapshot, so the values come
        ' from that file and its defaults.
        SmartClientEmbeddedDB.Instance.RefreshProperty()

        With SmartClientEmbeddedDB.Instance
            Assert.Equal("", .AcClientSocketID)
            Assert.Equal("N", .EnableLogFile)
            Assert.Equal("18099", .ClientSocketPort)
            Assert.Equal("cli40040DownloadUpload", .SyncManagerName)
            Assert.Equal("300", .ImageDownloadRowPerBatch)
        End With
    End Sub

    <Fact>
    Public Sub SetupSave_WrittenToSettingsFileAndReadBack()
        SaveSetup(18080, 1433, "Y")

        With SmartClientEmbeddedDB.Instance
            Assert.Equal(New String() {"http", "127.0.0.1", "18080"}, New String() {.AcServerProtocol, .AcServerIPHost, .AcServerPort})
            Assert.Equal(New String() {"HQDB", "admin", "secret", "Y"}, New String() {.LastDatabaseName, .LastUserName, .LastPassword, .EnableLogFile})
            Assert.True(.IsRememberLastLogin)
            Assert.Equal(New String() {"127.0.0.1,1433", "POS", "N"}, New String() {.POSDatabaseInstance, .POSDatabaseName, .IsRunScript_2018_3_0003})
            Assert.Equal(New String() {"CS01", "T01", "LOC01", "18099"}, New String() {.AcClientSocketID, .TerminalID, .AcLocationID, .ClientSocketPort})
        End With
    End Sub

    <Fact>
    Public Sub POSConnection_BuiltFromSettings_TakesMarsAndFindsNoServer()
        ' A free port, so no SQL Server is there to answer.
        Dim vPOSPort As Integer = FreePort()
        SaveSetup(18080, vPOSPort, "N")

        ' Rebuilds the SQL client singleton from the settings just saved.
        SmartSQLClient.ReInitInstance()

        Assert.Equal(String.Format("Data Source=127.0.0.1,{0};Initial Catalog=POS;Persist Security Info=True;User ID=sa;Password=pw;MultipleActiveResultSets = True", vPOSPort), SmartSQLClient.Instance.SmartSQLClientConnectionString)
        Assert.False(SmartSQLClient.Instance.CheckConnectionIsOpen())
    End Sub

    <Fact>
    Public Sub HeadOfficeCall_GoesToHostAndPortFromSettings()
        Dim vComponents As New System.ComponentModel.Container()
        ' A real HTTP channel with a binary-message dispatcher on path "bin" but no services
        ' registered, so calls reach it and fail with "Unknown service".
        Dim vHeadOffice As New IpHttpServerChannel(vComponents) With {.Port = FreePort()}
        vHeadOffice.Dispatchers.Add(New MessageDispatcher("bin", New BinMessage()))
        vHeadOffice.Open()
        Try
            SaveSetup(vHeadOffice.Port, 1433, "N")
            ' The client is first pointed at another unused port. A successful call to this server
            ' then proves the next reset really moved it.
            SmartConnectionLib.ResetInstance(String.Format("http://127.0.0.1:{0}/bin", FreePort()), "SmartIMSService", True)
            With SmartClientEmbeddedDB.Instance
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", .AcServerIPHost, .AcServerPort, .AcServerProtocol), "SmartIMSService", False)
            End With
            Dim vErrors As New SmartAccErrMsgList()
            Dim vCommandErrors As New SmartAccErrMsgList()

            ' The failed call returns 0 and records the server's error message in the list.
            Assert.Equal(0, SmartConnectionLib.Instance.DBExecuteSQL("UPDATE SysSetting SET DownCounter = DownCounter", vErrors))
            Assert.Contains("DBExecuteSQL Exception with message: Unknown service ""SmartIMSService""", vErrors.Text)
            ' SmartCommand takes the same head-office route, and its error carries the same
            ' message.
            Call New SmartCommand("UPDATE SysSetting SET DownCounter = DownCounter").ExecuteNonQueryCommand(vCommandErrors)
            Assert.Contains("Unknown service", vCommandErrors.Text)
        Finally
            ' Disposing the container closes the channel and frees its port.
            vComponents.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BatchCommandFile_MovedToProcessedAndRun()
        Dim vManager As New SmartBatchFileManager()
        Dim vMarker As String = Path.Combine(FAppDir, "tstart-batch-ran.txt")
        File.Delete(vMarker)
        ' A shell script with a .bat name; the shebang and LF line endings let it run on Unix.
        File.WriteAllText(Path.Combine(FAppDir, "BatchCommand", "tstart.bat"), "#!/bin/sh" & vbLf & "echo ran > tstart-batch-ran.txt" & vbLf)
        ' On Unix the script needs its execute bit before it can be started.
        If Path.DirectorySeparatorChar = "/"c Then Process.Start("chmod", "+x " & Path.Combine(FAppDir, "BatchCommand", "tstart.bat")).WaitForExit()
        Try
            ' Every file in the manager's command directory is processed; the checks below show
            ' that directory is BatchCommand under the app folder.
            For Each vFile As FileInfo In New DirectoryInfo(vManager.TargetBatchCommandDirectory).GetFiles()
                Assert.True(vManager.DoProcessBatchFile(vFile.FullName, vFile.Name))
            Next

            Assert.False(File.Exists(Path.Combine(FAppDir, "BatchCommand", "tstart.bat")))
            Assert.True(File.Exists(Path.Combine(FAppDir, "BatchCommand", "Processed", "tstart.bat")))
            ' The script runs in its own process, so the marker file may appear only after
            ' processing returns; the wait is up to 10 seconds.
            Assert.True(SpinWait.SpinUntil(Function() File.Exists(vMarker), 10000))
        Finally
            File.Delete(Path.Combine(FAppDir, "BatchCommand", "Processed", "tstart.bat"))
            File.Delete(vMarker)
        End Try
    End Sub

    <Fact>
    Public Sub ActivityLog_EnabledLogFile_AppendsToTodaysFileOfClientSocket()
        SaveSetup(18080, 1433, "Y")
        ' Log file name: the client socket ID saved by SaveSetup, "_Activity_Log_" and today's
        ' date in yyyy-MM-dd form, under the Log folder.
        Dim vLog As String = Path.Combine(FAppDir, "Log", String.Format("CS01_Activity_Log_{0:yyyy-MM-dd}.txt", Now))
        File.Delete(vLog)

        SmartFileLogger.Instance.WriteToLog("Open", "Program")
        SmartFileLogger.Instance.WriteToLog("Closed", "Program")

        Dim vLines As String() = File.ReadAllLines(vLog)
        ' Both writes append to the same file, in order, one line each.
        Assert.Equal(2, vLines.Length)
        Assert.EndsWith(" - Program - Closed", vLines(1))
        File.Delete(vLog)
    End Sub
#End Region

#Region "Rules"
    <Fact>
    Public Sub ActivityLog_LogFileNotEnabled_WritesNothing()
        ' With the log flag N, WriteToLog must not create today's file.
        SaveSetup(18080, 1433, "N")
        Dim vLog As String = Path.Combine(FAppDir, "Log", String.Format("CS01_Activity_Log_{0:yyyy-MM-dd}.txt", Now))
        File.Delete(vLog)

        SmartFileLogger.Instance.WriteToLog("Open", "Program")

        Assert.False(File.Exists(vLog))
    End Sub

    <Fact>
    Public Sub ConnectionSetting_BlankValuesSaveTheDefaults()
        ' Blank values are replaced by the defaults asserted below before being saved.
        SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionSetting("", "")
        SmartClientEmbeddedDB.Instance.RefreshProperty()

        Assert.Equal("N", SmartClientEmbeddedDB.Instance.EnableLogFile)
        Assert.Equal("cli40040DownloadUpload", SmartClientEmbeddedDB.Instance.SyncManagerName)
    End Sub

    <Fact>
    Public Sub DBInfo_SqlLogin_PartsAndFrameworkConnectionString()
        ' The driver name before "?" is split off, and the parts after it are read by key.
        Dim vInfo As New SmartDBInfo("MSSQL.NET?Server=127.0.0.1,1433;Database=TouchPOS;UserID=sa;Password=pw")

        Assert.Equal(New String() {"127.0.0.1,1433", "TouchPOS", "sa", "pw"}, New String() {vInfo.InstanceName, vInfo.DatabaseName, vInfo.UserName, vInfo.Password})
        Assert.False(vInfo.IsIntegratedSecurity)
        ' The rebuilt string drops the driver, and UserID becomes "User Id".
        Assert.Equal("Server=127.0.0.1,1433;Database=TouchPOS;User Id=sa;Password=pw", vInfo.DotnetFrameworkConnectionString)
    End Sub

    <Fact>
    Public Sub DBInfo_IntegratedSecuritySSPI_TrustedConnection()
        Dim vInfo As New SmartDBInfo("MSSQL.NET?Server=localhost;Database=TouchPOS;Integrated Security=SSPI")

        Assert.True(vInfo.IsIntegratedSecurity)
        ' Integrated Security=SSPI turns into Trusted_Connection=True, with no user or password.
        Assert.Equal("Server=localhost;Database=TouchPOS;Trusted_Connection=True", vInfo.DotnetFrameworkConnectionString)
    End Sub

    <Fact>
    Public Sub DBInfo_TrailingSemicolon_PartsStillRead()
        ' The trailing semicolon leaves an empty last part that is ignored.
        Dim vInfo As New SmartDBInfo("MSSQL.NET?Server=localhost;Database=TouchPOS;UserID=sa;Password=pw;")

        Assert.Equal("Server=localhost;Database=TouchPOS;User Id=sa;Password=pw", vInfo.DotnetFrameworkConnectionString)
    End Sub

    <Fact>
    Public Sub Command_StringParameter_QuotedEscapedAndUnicodeOnlyForDatabase()
        ' The "#s" suffix on the placeholder marks a string parameter.
        Dim vCommand As New SmartCommand("Select AcLocationID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        vCommand.SetParameter("AcClientSocketID", "O'Neil")

        ' The value's single quote is doubled, and the text is wrapped in single quotes.
        Assert.Equal("Select AcLocationID From AcClientSocket WHERE AcClientSocketID = 'O''Neil'", vCommand.GenerateScript())
        ' GenerateScript(True) adds the N prefix for a Unicode literal.
        Assert.Equal("Select AcLocationID From AcClientSocket WHERE AcClientSocketID = N'O''Neil'", vCommand.GenerateScript(True))
    End Sub

    <Fact>
    Public Sub Command_TypedParameters_NumberBareDateFormattedNullAndBadNumberLeftUnfilled()
        ' Suffixes: "#n" number, "#d" date, "#t" date and time, "#s" string.
        Dim vCommand As New SmartCommand("EXEC p @Qty#n, @Day#d, @At#t, @Note#s, @Bad#n")
        vCommand.SetParameter("Qty", "12.5")
        vCommand.SetParameter("Day", New DateTime(2024, 3, 8, 14, 5, 9))
        vCommand.SetParameter("At", New DateTime(2024, 3, 8, 14, 5, 9))
        vCommand.SetParameter("Note", CObj(DBNull.Value))
        vCommand.SetParameter("Bad", "abc")

        ' The number is written bare, the date as yyyy-MM-dd and the date-time as yyyy-MM-dd
        ' HH:mm:ss; DBNull becomes NULL, and the non-numeric "abc" leaves its placeholder
        ' unreplaced.
        Assert.Equal("EXEC p 12.5, '2024-03-08', '2024-03-08 14:05:09', NULL, @Bad#n", vCommand.GenerateScript())
    End Sub

    <Fact>
    Public Sub Command_NumberTextWithThousandsSeparator_OneBareNumber()
        Dim vCommand As New SmartCommand("EXEC p @Qty#n, @Note#s")
        ' "1,234.50" loses its thousands separator and becomes 1234.50 in the script.
        vCommand.SetParameter("Qty", "1,234.50")
        vCommand.SetParameter("Note", "x")

        Assert.Equal("EXEC p 1234.50, 'x'", vCommand.GenerateScript())
    End Sub

    <Fact>
    Public Sub Command_RowDecimalOnCommaDecimalMachine_PointInSql()
        Dim vCulture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma, so this checks that the script is not built with the
        ' thread's culture.
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim vCommand As New SmartCommand("EXEC p @Qty#n, @Note#s")
            vCommand.SetParameter("Qty", CObj(12.5D))
            vCommand.SetParameter("Note", "x")

            ' The decimal 12.5 still comes out with a point.
            Assert.Equal("EXEC p 12.5, 'x'", vCommand.GenerateScript())
        Finally
            ' The culture is restored even when the assertion fails, so other tests on this thread
            ' are not affected.
            Thread.CurrentThread.CurrentCulture = vCulture
        End Try
    End Sub

    <Fact>
    Public Sub SyncCommandFolder_PerTask_SynFilesTakenOthersOnlyMoved()
        ' Each task has its own folder under SyncCommand, named by the task name given here.
        Dim vManager As New SmartSyncFileManager("TstartTask")
        Dim vFolder As String = Path.Combine(FAppDir, "SyncCommand", "TstartTask")
        File.WriteAllText(Path.Combine(vFolder, "go.syn"), "")
        File.WriteAllText(Path.Combine(vFolder, "note.txt"), "")
        Try
            ' Only a .syn file is taken as a command, and DoProcessBatchFile returns True for it.
            Assert.True(vManager.DoProcessBatchFile(Path.Combine(vFolder, "go.syn"), "go.syn"))
            Assert.False(vManager.DoProcessBatchFile(Path.Combine(vFolder, "note.txt"), "note.txt"))

            Assert.Empty(Directory.GetFiles(vFolder))
            ' Both files, taken or not, are moved into Processed, which leaves the task folder
            ' empty.
            Assert.Equal(2, Directory.GetFiles(Path.Combine(vFolder, "Processed")).Length)
        Finally
            Directory.Delete(vFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Command_RowOverload_TakesTheNamedColumnsValue()
        Dim vTable As New DataTable()
        vTable.Columns.Add("Qty", GetType(Decimal))
        vTable.Columns.Add("Note", GetType(String))
        Dim vRow As DataRow = vTable.Rows.Add(12.5D, "x")
        Dim vCommand As New SmartCommand("EXEC p @Qty#n, @Note#s")
        ' The DataRow overload reads the column named like the parameter, so Qty gets 12.5 and
        ' Note gets "x".
        vCommand.SetParameter("Qty", vRow)
        vCommand.SetParameter("Note", vRow)

        Assert.Equal("EXEC p 12.5, 'x'", vCommand.GenerateScript())
    End Sub
#End Region

End Class
