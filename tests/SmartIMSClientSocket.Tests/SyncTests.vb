Imports System.Collections.Specialized
Imports System.Data
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports SmartAccLibrary

''' <summary>
''' The class is in the xUnit collection "SmartIMSClientSocket settings", so its tests never run in
''' parallel with others in that collection. That matters because they change process-wide state and
''' put it back afterwards: the SmartClientEmbeddedDB.Instance.DatasetFile, the
''' SmartSQLClient.Instance connection string and the thread culture.
''' </summary>
<Collection("SmartIMSClientSocket settings")>
Public Class SyncTests

#Region "Settings"
    ''' <summary>
    ''' The .dat is DataSet XML with one AcApplication row and one AcServerConnection row. {0}
    ''' inserts extra AcApplication columns just before its closing tag, and {1} becomes
    ''' AcServerPort, so one template serves both the FTP test and the unreachable-server test. For
    ''' example, WithDat("", 5000, …) gives &lt;AcServerPort&gt;5000&lt;/AcServerPort&gt; and no
    ''' extra columns, with the host fixed at 127.0.0.1.
    ''' </summary>
    Private Const DatFormat As String = "<NewDataSet><AcApplication><LastAcServerConnectionName>HQ</LastAcServerConnectionName><RememberLastLogin>Y</RememberLastLogin><LastUserName>admin</LastUserName><LastPassword>pw</LastPassword><LastDatabaseName>HQDB</LastDatabaseName><AcClientSocketID>CS01</AcClientSocketID><POSDatabaseInstance /><POSDatabaseName /><POSDatabaseUserName /><POSDatabasePassword /><POSDatabaseIsIntegratedSecurity /><POSDatabaseConnectionString /><POSDatabaseDownloadAll /><POSDatabaseAutoSync /><POSDatabaseAutoSyncInMinute>0</POSDatabaseAutoSyncInMinute><AcClientSocketDescription /><TerminalID /><EnableLogFile>N</EnableLogFile>{0}</AcApplication><AcServerConnection><AcServerConnectionName>HQ</AcServerConnectionName><AcServerIPHost>127.0.0.1</AcServerIPHost><AcServerPort>{1}</AcServerPort><AcServerSequenceNo>0</AcServerSequenceNo><AcServerProtocol>http</AcServerProtocol></AcServerConnection></NewDataSet>"

    ''' <summary>
    ''' Points SmartClientEmbeddedDB at a .dat written from DatFormat, runs Action, and restores the file name.
    ''' </summary>
    Private Shared Sub WithDat(ByVal ExtraColumns As String, ByVal ServerPort As Integer, ByVal Action As Action)
        ' A GUID-named file in the temp folder, so concurrent runs or leftover files never share a
        ' name.
        Dim vFile As String = Path.Combine(Path.GetTempPath(), "tsync-" & Guid.NewGuid.ToString("N") & ".dat")
        ' The current file name is captured before anything changes so the Finally can put it
        ' back.
        Dim vOldFile As String = SmartClientEmbeddedDB.Instance.DatasetFile
        ' The file is written before the Try, so if this write fails nothing has been switched yet
        ' and nothing needs restoring.
        File.WriteAllText(vFile, String.Format(DatFormat, ExtraColumns, ServerPort))
        Try
            SmartClientEmbeddedDB.Instance.DatasetFile = vFile
            Action()
        Finally
            ' Restoring in Finally means a failing Action cannot leave the singleton pointing at a
            ' file that is deleted on the next line, which would break later tests in the
            ' collection.
            SmartClientEmbeddedDB.Instance.DatasetFile = vOldFile
            File.Delete(vFile)
        End Try
    End Sub
#End Region

#Region "Chunked downloads"
    <Fact>
    Public Sub ChunkSize_IsSixtyFourKiBForEveryChunkedDownload()
        ' Each of the four chunked download classes must report 65536 bytes, that is 64 × 1024.
        Assert.Equal(65536, New SyncStock(False, Nothing).ChunkSize)
        Assert.Equal(65536, New SyncMember(False).ChunkSize)
        Assert.Equal(65536, New SyncVoucher(False).ChunkSize)
        Assert.Equal(65536, New SyncStockPromotion(False).ChunkSize)
    End Sub
#End Region

#Region "SyncPOSUpdate"
    <Fact>
    Public Sub ConvertBytes_DividesByPowerOf1024AndRejectsUnknownUnit()
        Dim vSync As New SyncPOSUpdate(False)
        ' 1536 / 1024 = 1.5 when the target unit is KB.
        Assert.Equal(1.5, vSync.ConvertBytes(1536, SyncPOSUpdate.convTo.KB))
        ' 42 is not a member of convTo; the cast forces an undefined enum value so ConvertBytes
        ' takes its fallback and returns -1.
        Assert.Equal(-1.0, vSync.ConvertBytes(1536, CType(42, SyncPOSUpdate.convTo)))
    End Sub

    <Fact>
    Public Sub ConvertSize_PicksUnitByMagnitudeAndShowsExactBytes()
        Dim vOldCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Invariant culture fixes the decimal point and thousands separator, so "1.5" and "10,240"
        ' compare the same on any machine; the old culture comes back in the Finally.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Dim vSync As New SyncPOSUpdate(False)
            ' Below 1024 the size stays in bytes.
            Assert.Equal("512 bytes (512 bytes)", vSync.ConvertSize(512))
            ' 10240 / 1024 = 10 KB, and the exact count is shown with thousands separators.
            Assert.Equal("10 KB (10,240 bytes)", vSync.ConvertSize(10240))
            ' 1572864 / 1048576 = 1.5 MB.
            Assert.Equal("1.5 MB (1,572,864 bytes)", vSync.ConvertSize(1572864))
            ' 1125899906842624 is 1024^5 bytes; at that magnitude the method gives the error text
            ' instead of a size.
            Assert.Equal("File Size Error. Please Retry.", vSync.ConvertSize(1125899906842624L))
        Finally
            Thread.CurrentThread.CurrentCulture = vOldCulture
        End Try
    End Sub

    <Fact>
    Public Sub FtpSetting_DatColumnsReplaceTheFixedServer()
        ' ReadFtpSetting is private, so it is reached by reflection. It changes the
        ' SmartFtpConnectionInfo passed to it in place, so the test inspects that same object
        ' afterwards.
        Dim vReadFtpSetting As MethodInfo = GetType(SyncPOSUpdate).GetMethod("ReadFtpSetting", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' All four fields start with fixed values, so any field the .dat overwrites is visible.
        Dim vAll As New SmartFtpConnectionInfo With {.FtpServerAddress = "fixed-host", .FtpServerPort = 21, .FtpServerUserName = "fixed-user", .FtpServerPassword = "fixed-pw"}
        ' All four POSUpdateFtp columns are present; the server port 1 plays no part in this test.
        WithDat("<POSUpdateFtpServerAddress>127.0.0.1</POSUpdateFtpServerAddress><POSUpdateFtpServerPort>2121</POSUpdateFtpServerPort><POSUpdateFtpServerUserName>tester</POSUpdateFtpServerUserName><POSUpdateFtpServerPassword>secret</POSUpdateFtpServerPassword>", 1,
                Sub() vReadFtpSetting.Invoke(New SyncPOSUpdate(False), New Object() {vAll}))
        Assert.Equal("127.0.0.1", vAll.FtpServerAddress)
        Assert.Equal(2121, vAll.FtpServerPort)
        Assert.Equal("tester", vAll.FtpServerUserName)
        Assert.Equal("secret", vAll.FtpServerPassword)

        ' With only the address column present, the other three fields must keep their fixed
        ' values. This shows that each column replaces only its own field, and only when the
        ' column exists.
        Dim vAddressOnly As New SmartFtpConnectionInfo With {.FtpServerAddress = "fixed-host", .FtpServerPort = 21, .FtpServerUserName = "fixed-user", .FtpServerPassword = "fixed-pw"}
        WithDat("<POSUpdateFtpServerAddress>127.0.0.1</POSUpdateFtpServerAddress>", 1,
                Sub() vReadFtpSetting.Invoke(New SyncPOSUpdate(False), New Object() {vAddressOnly}))
        Assert.Equal("127.0.0.1", vAddressOnly.FtpServerAddress)
        Assert.Equal(21, vAddressOnly.FtpServerPort)
        Assert.Equal("fixed-user", vAddressOnly.FtpServerUserName)
        Assert.Equal("fixed-pw", vAddressOnly.FtpServerPassword)
    End Sub
#End Region

#Region "GrabSyncLogger"
    <Fact>
    Public Sub JoinColumn_JoinsValuesShowingNullsAndBlankForMissingColumn()
        Dim vTable As New DataTable()
        vTable.Columns.Add("OrderId", GetType(String))
        vTable.Rows.Add("A-1")
        vTable.Rows.Add(DBNull.Value)
        vTable.Rows.Add("A-3")
        ' A DBNull cell appears as "(null)" and values are joined with ", ".
        Assert.Equal("A-1, (null), A-3", GrabSyncLogger.JoinColumn(vTable, "OrderId"))
        ' A column the table does not have yields an empty string rather than an exception.
        Assert.Equal("", GrabSyncLogger.JoinColumn(vTable, "MerchantID"))
    End Sub

    <Fact>
    Public Sub OneLine_FlattensLineBreaksAndCutsAtOneThousand()
        ' CR and LF each become a space, so the CRLF gives the two spaces between "one" and
        ' "line"; the leading space and the trailing LF are trimmed away.
        Assert.Equal("line one  line two", GrabSyncLogger.OneLine(" line one" & vbCrLf & "line two" & vbLf))
        Dim vLong As String = GrabSyncLogger.OneLine(New String("x"c, 1200))
        ' 1200 characters are cut to the first 1000, followed by "...".
        Assert.Equal(New String("x"c, 1000) & "...", vLong)
    End Sub

    <Fact>
    Public Sub TextSince_JoinsMessagesFromStartIndex()
        Dim vMessages As New StringCollection()
        vMessages.AddRange(New String() {"old", "first" & vbCrLf & "error", "second"})
        ' Start index 1 skips "old", each message is flattened as OneLine does, and the messages
        ' are joined with " | ".
        Assert.Equal("first  error | second", GrabSyncLogger.TextSince(vMessages, 1))
        ' A negative start is treated as 0, so the whole list is joined.
        Assert.Equal("old | first  error | second", GrabSyncLogger.TextSince(vMessages, -4))
        ' A start equal to the message count (3) gives an empty string.
        Assert.Equal("", GrabSyncLogger.TextSince(vMessages, 3))
    End Sub

    <Fact>
    Public Sub DescribePOSChange_ShowsBeforeAndVerifiedAfter()
        Dim vBefore As New GrabSyncLogger.POSOrderSnapshot With {.ReadOk = True, .Found = True, .Text = "State=ACCEPTED Status=N"}
        Dim vAfter As New GrabSyncLogger.POSOrderSnapshot With {.ReadOk = True, .Found = True, .Text = "State=DELIVERED Status=C"}
        Dim vMissing As New GrabSyncLogger.POSOrderSnapshot With {.ReadOk = True, .Text = "(not in POS)"}
        ' "(verified)" is added only when the after snapshot was both read and found.
        Assert.Equal("POS before: State=ACCEPTED Status=N | POS after: State=DELIVERED Status=C (verified)", GrabSyncLogger.DescribePOSChange(vBefore, vAfter))
        ' A missing before snapshot prints "(not read)"; vMissing has Found unset, so its text
        ' appears without the tag.
        Assert.Equal("POS before: (not read) | POS after: (not in POS)", GrabSyncLogger.DescribePOSChange(Nothing, vMissing))
        ' When the after snapshot is Nothing, the whole "POS after" part is left out.
        Assert.Equal("POS before: State=ACCEPTED Status=N", GrabSyncLogger.DescribePOSChange(vBefore, Nothing))
    End Sub
#End Region

#Region "Head office not answering"
    <Fact>
    Public Sub DownloadSync_HeadOfficeDown_RecordsErrorAndWritesNothing()
        Dim vErrors As New SmartAccErrMsgList
        Dim vSync As New SyncPOSReportFormat(False)
        ' FreePort gives a loopback port with nothing listening, so every call to the head office
        ' fails to connect.
        WithDat("", FreePort(),
                Sub()
                    ' RefreshProperty reloads the settings from the temp .dat, so host, port and
                    ' protocol on the next line come from it.
                    SmartClientEmbeddedDB.Instance.RefreshProperty()
                    SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerPort, SmartClientEmbeddedDB.Instance.AcServerProtocol), "SmartIMSService", True)
                    vSync.SynchronizeData(New DevExpress.XtraEditors.ProgressBarControl, vErrors)
                End Sub)
        ' The failed download is recorded in vErrors instead of being thrown, and no server rows
        ' are kept.
        Assert.True(vErrors.Count > 0)
        Assert.Contains("DBGetTableFromSQL Exception", vErrors.Text)
        Assert.Equal(0, vSync.dtServerData.Rows.Count)
    End Sub
#End Region

#Region "POS data backup"
    <Fact>
    Public Sub Backup_POSDatabaseDown_RecordsSelectErrorInsteadOfThrowing()
        ' The backup step is private, so it is reached by reflection. vArgs is kept in a variable
        ' so the error list passed in can be read after Invoke.
        Dim vBackup As MethodInfo = GetType(SyncPOSDataBackup).GetMethod("DoBackup_AcCSMRazerDirectPaymentLink", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim vOldConnection As String = SmartSQLClient.Instance.SmartSQLClientConnectionString
        Dim vArgs As Object() = {New DevExpress.XtraEditors.ProgressBarControl, New DevExpress.XtraEditors.LabelControl, New SmartAccErrMsgList}
        ' No server listens on the free port, and Connect Timeout=2 keeps the failing connect
        ' short.
        SmartSQLClient.Instance.SmartSQLClientConnectionString = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=POS;User ID=sa;Password=pw;Connect Timeout=2", FreePort())
        Try
            vBackup.Invoke(New SyncPOSDataBackup(False), vArgs)
        Finally
            ' The shared connection string is restored even if Invoke throws, so later tests see
            ' the original.
            SmartSQLClient.Instance.SmartSQLClientConnectionString = vOldConnection
        End Try
        ' If the method threw, Invoke would wrap the exception in a TargetInvocationException and
        ' fail the test; the test requires the SELECT failure to land in the error list instead.
        Assert.Contains("ExecuteDataTable Exception", CType(vArgs(2), SmartAccErrMsgList).Text)
    End Sub
#End Region

End Class
