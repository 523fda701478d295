' Builds one client-side connection to a RemObjects SDK / Data Abstract server and adds a set of
' shared WinForms and DataTable helpers. SmartConnectionLib is kept as a single object, created
' lazily by Instance or rebuilt by ResetInstance. Each constructor wires a channel, a binary
' message, a remote service and a remote data adapter, then creates two service proxies over that
' same message and channel. The query methods open a separate SmartConnectionServerLib from the
' singleton's URL and service name plus the last credentials held by SmartClientEmbeddedDB.
' Failures are added to the caller's error list instead of being thrown. SmartLib is a stateless
' group of shared helpers for MDI forms, copying rows by column name, change detection,
' connection-string quoting and gzip.
Imports System.Data
Imports System.IO

Imports RemObjects.DataAbstract
Imports RemObjects.SDK
Imports System.Reflection
Imports System.Windows.Forms

Imports SmartAccLibrary
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports DevExpress.XtraEditors
Imports System.IO.Compression
Imports System.Text

''' <summary>
''' Holds the client-side transport objects and service proxies; outside code normally gets it
''' through Instance or ResetInstance, since both constructors are Protected.
''' </summary>
Public Class SmartConnectionLib
    ''' <summary>
    ''' The single shared object returned by Instance and ResetInstance; it stays Nothing until one
    ''' of them first runs.
    ''' </summary>
    Private Shared FInstance As SmartConnectionLib
    Private FServerURL As String
    Private FServiceName As String
    Private FSmartRemoteService As RemoteService
    ''' <summary>
    ''' Shared by every object of this class, so each constructor run replaces it; proxies built
    ''' earlier keep a reference to the channel they were given, while this field and
    ''' SmartClientChannel return the newest one.
    ''' </summary>
    Private Shared FSmartClientChannel As IpHttpClientChannel
    Private FSmartMessage As BinMessage
    Private FSmartBinDataStreamer As Bin2DataStreamer
    Private FSmartRemoteAdapter As RemoteDataAdapter

    ''' <summary>
    ''' Proxy used by DBExecuteSQL; the query methods use the proxy of a separate
    ''' SmartConnectionServerLib instead.
    ''' </summary>
    Private FSmartDynamicSQL As ISmartIMSService
    Private FSmartLoginService As ISmartMultiDBLoginService
    Private FSmartUserInfo As RemObjects.DataAbstract.Server.UserInfo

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

    Public Property SmartLoginService As ISmartMultiDBLoginService
        Get
            Return FSmartLoginService
        End Get
        Set(value As ISmartMultiDBLoginService)
            FSmartLoginService = value
        End Set
    End Property
    Public Property SmartUserInfo As RemObjects.DataAbstract.Server.UserInfo
        Get
            Return FSmartUserInfo
        End Get
        Set(value As RemObjects.DataAbstract.Server.UserInfo)
            FSmartUserInfo = value
        End Set
    End Property
    Public Property SmartRemoteService As RemoteService
        Get
            Return FSmartRemoteService
        End Get
        Set(value As RemoteService)
            FSmartRemoteService = value
        End Set
    End Property
    Public Shared Property SmartClientChannel As IpHttpClientChannel
        Get
            Return FSmartClientChannel
        End Get
        Set(value As IpHttpClientChannel)
            FSmartClientChannel = value
        End Set
    End Property
    Public Property SmartBinDataStreamer As Bin2DataStreamer
        Get
            Return FSmartBinDataStreamer
        End Get
        Set(value As Bin2DataStreamer)
            FSmartBinDataStreamer = value
        End Set
    End Property
    Public Property SmartMessage As BinMessage
        Get
            Return FSmartMessage
        End Get
        Set(value As BinMessage)
            FSmartMessage = value
        End Set
    End Property
    Public Property SmartRemoteDataAdapter As RemoteDataAdapter
        Get
            Return FSmartRemoteAdapter
        End Get
        Set(value As RemoteDataAdapter)
            FSmartRemoteAdapter = value
        End Set
    End Property
    Public Property SmartDynamicSQL As ISmartIMSService
        Get
            Return FSmartDynamicSQL
        End Get
        Set(value As ISmartIMSService)
            FSmartDynamicSQL = value
        End Set
    End Property

    ''' <summary>
    ''' Parameterless constructor used by Instance; it wires the same object graph as the
    ''' two-argument constructor but fills in default endpoint values first.
    ''' </summary>
    Protected Sub New()
        ' On a new object the backing fields are Nothing, and VB compares Nothing as equal to
        ' String.Empty, so both checks always pass and this constructor always uses the local
        ' default URL and service name.
        If ServerURL = String.Empty Then
            ServerURL = "http://127.0.0.1:8000/bin"
        End If
        If ServiceName = String.Empty Then
            ServiceName = "SmartIMSService"
        End If

        ' All five objects are created before any With block runs, because the blocks below link
        ' them to each other.
        FSmartRemoteService = New RemoteService
        FSmartClientChannel = New IpHttpClientChannel
        FSmartMessage = New BinMessage
        FSmartBinDataStreamer = New Bin2DataStreamer
        FSmartRemoteAdapter = New RemoteDataAdapter
        ' Set Properties
        With FSmartClientChannel
            ' The channel target is copied from ServerURL here; later changes to ServerURL alone
            ' do not move the channel, which is why ResetInstance also sets TargetUrl.
            .TargetUrl = ServerURL
            .UseConnectionPooling = True
            .Timeout = 900
            .TimeoutEnabled = True
            .KeepAlive = True
        End With
        With FSmartMessage
            .UseCompression = True
            .EnforceMaxMessageSize = False
            .MaxMessageSize = 924288000
            .MaxDecompressedMessageSize = 924288000
        End With
        ' The remote service joins the shared channel and the message, and the adapter below
        ' reaches the server through this remote service.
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
        ' Both proxies take the same message and channel objects, so the compression and timeout
        ' settings set above also apply to their calls.
        FSmartDynamicSQL = CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)
        ' Login Services Trial
        FSmartLoginService = CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)
    End Sub

    ''' <summary>
    ''' Same wiring as the parameterless constructor, but with the caller's URL and service name and
    ''' no fallback when either is empty.
    ''' </summary>
    Protected Sub New(ByVal sTargetURL As String, ByVal sServiceName As String)
        ServerURL = sTargetURL
        ServiceName = sServiceName
        FSmartRemoteService = New RemoteService
        FSmartClientChannel = New IpHttpClientChannel
        FSmartMessage = New BinMessage
        FSmartBinDataStreamer = New Bin2DataStreamer
        FSmartRemoteAdapter = New RemoteDataAdapter
        ' Set Properties
        With FSmartClientChannel
            .TargetUrl = ServerURL
            .UseConnectionPooling = True
            .Timeout = 900
            .TimeoutEnabled = True
            .KeepAlive = True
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
        FSmartDynamicSQL = CoSmartIMSService.Create(FSmartMessage, FSmartClientChannel)
        ' Login Services Trial
        FSmartLoginService = CoSmartMultiDBLoginService.Create(SmartMessage, SmartClientChannel)

    End Sub

    ''' <summary>
    ''' Lazily creates the singleton with default settings on the first call and returns that same
    ''' object afterwards, until ResetInstance replaces it.
    ''' </summary>
    Public Shared Function Instance() As SmartConnectionLib
        If FInstance Is Nothing Then
            FInstance = New SmartConnectionLib
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' With IsNew True a new instance is always built with the given values. Otherwise an existing
    ''' instance gets the new channel target, ServerURL and ServiceName.
    ''' </summary>
    Public Shared Function ResetInstance(ByVal sTargetURL As String, ByVal sServiceName As String, Optional IsNew As Boolean = False) As SmartConnectionLib
        ' Clearing the reference makes the next check build a new object; the old one is dropped,
        ' but its proxies and any references callers still hold stay usable.
        If IsNew = True AndAlso Not FInstance Is Nothing Then
            FInstance = Nothing
        End If

        If FInstance Is Nothing Then
            FInstance = New SmartConnectionLib(sTargetURL, sServiceName)
        Else
            ' FSmartClientChannel is shared, so this retargets the channel made by the latest
            ' constructor run; the proxies and remote service that hold that channel send their
            ' later calls to the new URL.
            With FSmartClientChannel
                .TargetUrl = sTargetURL
            End With
            FInstance.ServerURL = sTargetURL
            FInstance.ServiceName = sServiceName
        End If
        Return FInstance
    End Function
    ''' <summary>
    ''' DBGet DataTable Form SQL Statement
    ''' </summary>
    Public Function DBGetTableFromSQL(ByVal sTableName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList, Optional iMaxRecords As Integer = -1) As DataTable
        ' The table is created before the Try so that a named, empty table is still returned when
        ' the call fails.
        Dim dt As DataTable

        dt = New DataTable(sTableName)
        Try
            ' A new server connection is built on every call from the singleton's URL and service
            ' name, not from this object's, plus the last user name, password and database stored
            ' by SmartClientEmbeddedDB.
            Dim objConnection As SmartConnectionServerLib = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL,
                                                                                         SmartConnectionLib.Instance.ServiceName,
                                                                                         SmartClientEmbeddedDB.Instance.LastUserName,
                                                                                         SmartClientEmbeddedDB.Instance.LastPassword,
                                                                                         SmartClientEmbeddedDB.Instance.LastDatabaseName)
            ' iMaxRecords is passed through unchanged; its default of -1 is whatever the server
            ' takes it to mean.
            Dim bin As RemObjects.SDK.Types.Binary = objConnection.SmartDynamicSQL.CustomSQLGetData(sSQL, True, iMaxRecords)
            ' The binary result is decoded with this object's own streamer, read from the stream
            ' table "SQLResult" into dt, which keeps the name sTableName.
            FSmartBinDataStreamer.ReadDataTable(bin, "SQLResult", dt, True, True)
        Catch objException As Exception
            ' On any failure the message is added to eRsc and dt is returned empty or partly
            ' filled, so callers must check eRsc and not rely on the row count.
            eRsc.Add("DBGetTableFromSQL Exception with message: " & objException.Message)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' DBGetDataset as Xml from SQL statement
    ''' </summary>
    Public Function DBGetDatasetFromSQL(ByVal paramDatasetName As String, ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As DataSet
        Dim ds As DataSet

        ds = New DataSet(paramDatasetName)
        Try
            Dim objConnection As SmartConnectionServerLib = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL,
                                                                                         SmartConnectionLib.Instance.ServiceName,
                                                                                         SmartClientEmbeddedDB.Instance.LastUserName,
                                                                                         SmartClientEmbeddedDB.Instance.LastPassword,
                                                                                         SmartClientEmbeddedDB.Instance.LastDatabaseName)

            ' The server returns the dataset serialized as XML inside a Binary stream.
            Dim bin As RemObjects.SDK.Types.Binary = objConnection.SmartDynamicSQL.CustomSQLGetDataset(sSQL)
            ' A Nothing result leaves ds as an empty dataset with no tables, and no error is
            ' recorded.
            If Not bin Is Nothing Then
                ' ReadSchema builds the tables and columns from the inline schema in the XML
                ' before loading the rows.
                ds.ReadXml(bin, XmlReadMode.ReadSchema)
            End If
        Catch objException As Exception
            eRsc.Add("DBGetDatasetFromSQL Exception with message: " & objException.Message)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Execute SQL Insert/Delete/Update in SQL Statement directly
    ''' </summary>
    Public Function DBExecuteSQL(ByVal sSQL As String, ByRef eRsc As SmartAccErrMsgList) As Integer
        Dim iNoOfChangedRows As Integer

        Try
            ' Unlike the query methods, this uses this object's own proxy directly, with no
            ' credentials from SmartClientEmbeddedDB.
            iNoOfChangedRows = SmartDynamicSQL.CustomSQLExecuteCommand(sSQL)
        Catch objException As Exception
            eRsc.Add("DBExecuteSQL Exception with message: " & objException.Message)
        End Try
        ' After a failure this returns 0, the default Integer value, so 0 alone does not tell "no
        ' rows changed" from an error; eRsc does.
        Return iNoOfChangedRows
    End Function

End Class

''' <summary>
''' Stateless shared helpers; nothing here keeps state between calls.
''' </summary>
Public Class SmartLib
    Public Enum SystemObjectType
        Screen = 1
        Process = 2
        Enquiry = 3
        Report = 4
    End Enum
#Region " Form related "
    Public Shared Sub CallMDI(ByVal fParentForm As XtraForm, ByVal fChildForm As XtraForm)
        fChildForm.MdiParent = fParentForm
        fChildForm.Show()
    End Sub

    ''' <summary>
    ''' strFormName must be the full, namespace-qualified type name of a form in the executing
    ''' assembly; the name is matched case-insensitively.
    ''' </summary>
    Public Shared Sub CallMDI(ByVal fParentForm As XtraForm, ByVal strFormName As String)
        Try
            Dim objExecutingAssembly As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim fChildForm As XtraForm = CType(objExecutingAssembly.CreateInstance(strFormName, True), XtraForm)
            ' CreateInstance returns Nothing for an unknown type name, so this line then throws
            ' NullReferenceException and the "Form not found" message is shown; a type that is not
            ' an XtraForm fails the CType above and goes to the general handler.
            fChildForm.MdiParent = fParentForm
            fChildForm.Show()
        Catch nullRefExc As NullReferenceException
            MessageBox.Show("Invalid Form name.", "Form not found")
        Catch exc As Exception
            MessageBox.Show(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Closes only the MDI children whose Name starts with "cli2" or "cli4"; other children stay
    ''' open.
    ''' </summary>
    Public Shared Sub CloseAllMDI(ByVal fParentForm As XtraForm)
        Try
            Dim f As XtraForm
            ' MdiChildren returns an array, so closing forms inside the loop does not change the
            ' sequence being walked.
            For Each f In fParentForm.MdiChildren
                If f.Name.StartsWith("cli2") Or f.Name.StartsWith("cli4") Then
                    f.Close()
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub MinimizeAllMDI(ByVal fParentForm As XtraForm)
        Dim f As XtraForm
        ' Every child must be an XtraForm; any other form type makes the loop variable cast throw,
        ' and this method does not catch it. The same holds for MaximizeAllMDI and RestoreAllMDI.
        For Each f In fParentForm.MdiChildren
            f.WindowState = FormWindowState.Minimized
        Next
    End Sub

    Public Shared Sub MaximizeAllMDI(ByVal fParentForm As XtraForm)
        Dim f As XtraForm
        For Each f In fParentForm.MdiChildren
            f.WindowState = FormWindowState.Maximized
        Next
    End Sub
    Public Shared Sub RestoreAllMDI(ByVal fParentForm As XtraForm)
        Dim f As XtraForm
        For Each f In fParentForm.MdiChildren
            f.WindowState = FormWindowState.Normal
        Next
    End Sub

    ''' <summary>
    ''' Same reflection lookup as CallMDI, but the form is shown modally and has no MDI parent.
    ''' </summary>
    Public Shared Sub CallFormAsDialog(ByVal strFormName As String)
        Try
            Dim objExecutingAssembly As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim fChildForm As XtraForm = CType(objExecutingAssembly.CreateInstance(strFormName, True), XtraForm)
            fChildForm.ShowDialog()
        Catch nullRefExc As NullReferenceException
            MessageBox.Show("Invalid Form name.", "Form not found")
        Catch exc As Exception
            MessageBox.Show(exc.ToString())
        End Try
    End Sub
#End Region
#Region " Database related "
    Public Shared Sub DBMakeDataTableCaptionAsColumn(ByRef dt As DataTable)
        Dim dataCol As DataColumn
        Dim strCol As String

        ' Sets each column's Caption back to its ColumnName, replacing any display caption set
        ' earlier.
        For Each dataCol In dt.Columns
            strCol = dataCol.ColumnName
            dt.Columns.Item(strCol).Caption = strCol
        Next
    End Sub

    Public Shared Sub DBMakeGridViewCaptionAsColumnName(ByRef gv As DevExpress.XtraGrid.Views.Grid.GridView, ByRef dt As DataTable)
        Dim dataCol As DataColumn
        Dim strCol As String

        ' Every column of dt must also exist in the grid view under the same name, since each
        ' caption is set through a lookup by that name.
        For Each dataCol In dt.Columns
            strCol = dataCol.ColumnName
            gv.Columns(strCol).Caption = strCol
        Next
    End Sub

    Public Shared Sub DBCopyDataTableToDataTableWithColumnExists(ByVal dtSource As DataTable, ByVal dtDestination As DataTable)
        Dim drSource, drDestination As DataRow
        Dim dtcSource As DataColumn

        ' The destination's rows are cleared first, so it ends up holding exactly one new row for
        ' each source row.
        dtDestination.Rows.Clear()
        For Each drSource In dtSource.Rows
            With dtDestination
                drDestination = .NewRow()
                ' Values are matched by column name; destination columns absent from the source
                ' keep their defaults, and source-only columns are skipped. Example: source (ID,
                ' Name, Tmp), destination (ID, Name, Flag) copies ID and Name, and Flag keeps its
                ' default value.
                For Each dtcSource In dtSource.Columns
                    If .Columns.Contains(dtcSource.ColumnName) Then
                        drDestination.Item(dtcSource.ColumnName) = drSource.Item(dtcSource.ColumnName)
                    End If
                Next
                ' Adding the row applies the destination's constraints, so a duplicate key or a
                ' null in a non-null column throws here and leaves the rows copied so far in
                ' place.
                .Rows.Add(drDestination)
            End With
        Next
    End Sub

    Public Shared Sub DBCopyDataRowToDataRowWithColumnExists(ByVal drSource As DataRow, ByVal drDestination As DataRow)
        Dim dtcSource As DataColumn

        ' Copies every same-named column from one row into an existing row, so the destination
        ' row's state changes as normal edits would change it.
        For Each dtcSource In drSource.Table.Columns
            If drDestination.Table.Columns.Contains(dtcSource.ColumnName) Then
                drDestination.Item(dtcSource.ColumnName) = drSource.Item(dtcSource.ColumnName)
            End If
        Next
    End Sub

    Public Shared Sub DBCopyDataRowToDataRowWithColumnExists(ByVal drSource As DataRow, ByVal drDestination As DataRow, ByVal ParamArray excludeColumns As String())
        Dim dtcSource As DataColumn

        For Each dtcSource In drSource.Table.Columns
            Dim bIsExcludeColumn As Boolean = False
            ' Exclusions are compared case-insensitively through ToLower, so "id" excludes a
            ' column named "ID".
            For Each excludeColumn As String In excludeColumns
                If dtcSource.ColumnName.ToLower = excludeColumn.ToLower Then
                    bIsExcludeColumn = True
                    Exit For
                End If
            Next
            If bIsExcludeColumn Then
                Continue For
            End If
            If drDestination.Table.Columns.Contains(dtcSource.ColumnName) Then
                drDestination.Item(dtcSource.ColumnName) = drSource.Item(dtcSource.ColumnName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes exclusions as one semicolon-separated string. A call with a single string argument
    ''' binds to this overload rather than the ParamArray one, so "ID;CreatedOn" excludes both the
    ''' ID and CreatedOn columns.
    ''' </summary>
    Public Shared Sub DBCopyDataRowToDataRowWithColumnExists(ByVal drSource As DataRow, ByVal drDestination As DataRow, ByVal excludeColumns As String)
        Dim excludeColumnArr As String() = excludeColumns.Split(";"c)
        Dim dtcSource As DataColumn

        For Each dtcSource In drSource.Table.Columns
            Dim bIsExcludeColumn As Boolean = False
            For Each excludeColumn As String In excludeColumnArr
                If dtcSource.ColumnName.ToLower = excludeColumn.ToLower Then
                    bIsExcludeColumn = True
                    Exit For
                End If
            Next
            If bIsExcludeColumn Then
                Continue For
            End If
            If drDestination.Table.Columns.Contains(dtcSource.ColumnName) Then
                drDestination.Item(dtcSource.ColumnName) = drSource.Item(dtcSource.ColumnName)
            End If
        Next
    End Sub

#End Region
#Region "System, Object, Method, etc."
    ''' <summary>
    ''' Maps the enum to its one-letter code; any value outside the four members, such as CType(9,
    ''' SystemObjectType), also gets "R", the same code as Report.
    ''' </summary>
    Public Shared Function GetSystemObjectType(ByVal enumSystemObjectType As SystemObjectType) As String
        Select Case enumSystemObjectType
            Case SystemObjectType.Screen
                Return "S"
            Case SystemObjectType.Process
                Return "P"
            Case SystemObjectType.Enquiry
                Return "Q"
            Case SystemObjectType.Report
                Return "R"
            Case Else
                Return "R"
        End Select
    End Function
#End Region
#Region "Default Values"
    ''' <summary>
    ''' Fixed upper bound; a new DateTime is built on each call.
    ''' </summary>
    Public Shared Function SmartMaxDate() As DateTime
        Return New DateTime(3000, 1, 1)
    End Function
    Public Shared Function SmartMinDate() As DateTime
        Return New DateTime(1899, 1, 1)
    End Function
#End Region

    Public Shared Sub OpenURL(ByVal URL As String)
        Process.Start(URL)
    End Sub

    ''' <summary>
    ''' Returns True at the first sign of change; a Nothing dataset counts as unchanged.
    ''' </summary>
    Public Shared Function HasChanges(ByVal dataSet As DataSet) As Boolean
        If dataSet Is Nothing Then Return False
        For iTblCnt = 0 To dataSet.Tables.Count - 1
            For iRowCnt = 0 To dataSet.Tables(iTblCnt).Rows.Count - 1
                ' The row checks sit inside the column loop, so rows of a table with no columns
                ' are never checked, not even Added or Deleted ones.
                For iColCnt = 0 To dataSet.Tables(iTblCnt).Columns.Count - 1
                    ' Added and Deleted rows are settled first because an Added row has no
                    ' Original version and a Deleted row has no Current version, so reading those
                    ' versions below would throw.
                    If dataSet.Tables(iTblCnt).Rows(iRowCnt).RowState = DataRowState.Added OrElse dataSet.Tables(iTblCnt).Rows(iRowCnt).RowState = DataRowState.Deleted Then
                        Return True
                    End If
                    ' For all other rows the values are compared one by one, so a Modified row
                    ' whose values were edited and then set back, such as "A" to "B" to "A",
                    ' counts as unchanged; two DBNull values are equal.
                    If Not dataSet.Tables(iTblCnt).Rows(iRowCnt).Item(iColCnt, DataRowVersion.Original).Equals(dataSet.Tables(iTblCnt).Rows(iRowCnt).Item(iColCnt, DataRowVersion.Current)) Then
                        Return True
                    End If
                Next
            Next
        Next
        Return False
    End Function

    Public Shared Function ConvertBooleanToYN(ByVal bValue As Boolean) As String
        If bValue = True Then
            Return "Y"
        End If
        Return "N"
    End Function

    ''' <summary>
    ''' A connection-string value holding ; = ' " or outer spaces is put in double quotes, with its
    ''' own double quotes doubled; any other value is returned as it is.
    ''' </summary>
    Public Shared Function QuoteConnectionValue(ByVal value As String) As String
        ' Example: abc is returned as it is, my;pw becomes "my;pw", and a"b becomes "a""b".
        If String.IsNullOrEmpty(value) OrElse (value.IndexOfAny(New Char() {";"c, "="c, "'"c, """"c}) < 0 AndAlso value.Trim() = value) Then
            Return value
        End If
        Return """" & value.Replace("""", """""") & """"
    End Function


    ''' <summary>
    ''' Gzip-compresses the whole array; a Nothing array throws.
    ''' </summary>
    Public Shared Function Compress(ByVal data As Byte()) As Byte()
        Using mstream As New MemoryStream()
            Using gzstream As New GZipStream(mstream, CompressionMode.Compress)
                ''write the compressed byte data to the gzipstream object
                gzstream.Write(data, 0, data.Length)
                '' make sure the GZipStream has properly disposed of the
                '' compressed byte array(Even Close() will do the job)
                gzstream.Close()
                '' return the compressed memory stream byte array
                Return mstream.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reverses Compress, but returns the decompressed bytes as text rather than as an array.
    ''' </summary>
    Public Shared Function Decompress(ByVal data As Byte()) As String
        Using mstream As New MemoryStream(data)
            Using gzstream As New GZipStream(mstream, CompressionMode.Decompress)
                ' VB array bounds are inclusive, so this buffer holds 4096001 bytes.
                Dim buffer As Byte() = New Byte(4096000) {}
                Using output As New MemoryStream()
                    Dim iRead As Integer
                    Do
                        ' A single Read may return fewer bytes than asked, so the loop keeps
                        ' reading until the stream ends.
                        iRead = gzstream.Read(buffer, 0, buffer.Length)
                        ' The last pass writes 0 bytes, which leaves output unchanged, and the
                        ' loop then ends.
                        output.Write(buffer, 0, iRead)
                    Loop While iRead > 0
                    ' The bytes are taken as UTF-8.
                    Return Encoding.UTF8.GetString(output.ToArray())
                End Using
            End Using
        End Using
    End Function

End Class
