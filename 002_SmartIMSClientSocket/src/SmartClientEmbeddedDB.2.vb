Imports SmartUtilities
''' <summary>
''' Caches the settings held in one XML dataset file beside the executable and rewrites that file on
''' request. It exposes a single shared instance through Instance. Values come from the first row of
''' the AcApplication and AcServerConnection tables. Each Write method reloads the whole file, edits
''' that row and saves it again, and does not update these cached properties.
''' </summary>
Public Class SmartClientEmbeddedDB
    ''' <summary>
    ''' Lazily created by Instance and then shared by every caller; RefreshProperty and the Write
    ''' methods all resolve the file path through it.
    ''' </summary>
    Private Shared FInstance As SmartClientEmbeddedDB
    Private FDatasetFile, FLastAcServerConnectionName, FLastUserName, FLastPassword As String
    Private FLastDatabaseName, FAcClientSocketID, FPOSDatabaseInstance, FPOSDatabaseName As String
    Private FPOSDatabaseUserName, FPOSDatabasePassword, FPOSDatabaseIsIntegratedSecurity, FPOSDatabaseConnectionString, FPOSDatabaseDownloadAll As String
    Private FPOSDatabaseAutoSync As String
    Private FPOSDatabaseAutoSyncInMinute As Double
    Private FAcClientSocketDescription, FTerminalID, FEnableLogFile, FImageDownloadRowPerBatch, FImageUpdateRowPerBatch, FMACAddress, FAcLocationID, FSyncManagerName As String
    Private FAcServerConnectionName, FAcServerIPHost, FAcServerPort, FAcServerProtocol As String
    Private FIsRememberLastLogin As Boolean
    ''' <summary>
    ''' Kept as an Integer even though the AcServerSequenceNo property is typed String, so text
    ''' assigned to the property must parse as a number.
    ''' </summary>
    Private FAcServerSequenceNo As Integer
    Private FClientSocketPort As String
    ''' <summary>
    ''' These run-script flags are kept as text; when their columns are absent from the file,
    ''' RefreshProperty falls back to "N" for each.
    ''' </summary>
    Private FIsRunScript_2017_1_0006 As String
    Private FIsRunScript_2018_3_0001 As String
    Private FIsRunScript_2018_3_0003 As String
    Private FIsRunScript_DynaMod_MultiThreadEnabled As String

    Public Property DatasetFile() As String
        Get
            Return FDatasetFile
        End Get
        Set(ByVal value As String)
            FDatasetFile = value
        End Set
    End Property
    Public Property LastAcServerConnectionName() As String
        Get
            Return FLastAcServerConnectionName
        End Get
        Set(ByVal value As String)
            FLastAcServerConnectionName = value
        End Set
    End Property
    Public Property IsRememberLastLogin() As Boolean
        Get
            Return FIsRememberLastLogin
        End Get
        Set(ByVal value As Boolean)
            FIsRememberLastLogin = value
        End Set
    End Property
    Public Property LastUserName() As String
        Get
            Return FLastUserName
        End Get
        Set(ByVal value As String)
            FLastUserName = value
        End Set
    End Property
    Public Property LastPassword() As String
        Get
            Return FLastPassword
        End Get
        Set(ByVal value As String)
            FLastPassword = value
        End Set
    End Property
    Public Property LastDatabaseName() As String
        Get
            Return FLastDatabaseName
        End Get
        Set(ByVal value As String)
            FLastDatabaseName = value
        End Set
    End Property
    Public Property AcClientSocketID() As String
        Get
            Return FAcClientSocketID
        End Get
        Set(ByVal value As String)
            FAcClientSocketID = value
        End Set
    End Property
    Public Property POSDatabaseInstance() As String
        Get
            Return FPOSDatabaseInstance
        End Get
        Set(ByVal value As String)
            FPOSDatabaseInstance = value
        End Set
    End Property
    Public Property POSDatabaseName() As String
        Get
            Return FPOSDatabaseName
        End Get
        Set(ByVal value As String)
            FPOSDatabaseName = value
        End Set
    End Property
    Public Property POSDatabaseUserName() As String
        Get
            Return FPOSDatabaseUserName
        End Get
        Set(ByVal value As String)
            FPOSDatabaseUserName = value
        End Set
    End Property
    Public Property POSDatabasePassword() As String
        Get
            Return FPOSDatabasePassword
        End Get
        Set(ByVal value As String)
            FPOSDatabasePassword = value
        End Set
    End Property
    Public Property POSDatabaseIsIntegratedSecurity() As String
        Get
            Return FPOSDatabaseIsIntegratedSecurity
        End Get
        Set(ByVal value As String)
            FPOSDatabaseIsIntegratedSecurity = value
        End Set
    End Property
    ''' <summary>
    ''' The getter re-applies the same rewrite as the setter, so a value already in the field reads
    ''' back normalised. A Nothing field is returned unchanged rather than being given the suffix.
    ''' </summary>
    Public Property POSDatabaseConnectionString() As String
        Get
            If FPOSDatabaseConnectionString Is Nothing Then
                Return FPOSDatabaseConnectionString
            End If
            ' The Replace only matches this exact spelling and spacing; "Asynchronous
            ' Processing=True" without spaces would not be replaced, but the Contains check below
            ' would still append the key.
            FPOSDatabaseConnectionString = FPOSDatabaseConnectionString.Replace("Asynchronous Processing = True", "MultipleActiveResultSets = True")
            ' Contains is case-sensitive, so a string already holding "multipleactiveresultsets"
            ' in another casing still gets a second key appended.
            If Not (FPOSDatabaseConnectionString.Contains("MultipleActiveResultSets")) Then
                FPOSDatabaseConnectionString = String.Format("{0}; MultipleActiveResultSets = True ", FPOSDatabaseConnectionString)
            End If
            Return FPOSDatabaseConnectionString
        End Get
        Set(ByVal value As String)
            ' Calling Replace on a Nothing value throws NullReferenceException. RefreshProperty
            ' never passes Nothing, because it uses ToString on the cell, which turns DBNull into
            ' an empty string.
            value = value.Replace("Asynchronous Processing = True", "MultipleActiveResultSets = True")
            If Not value.Contains("MultipleActiveResultSets") Then
                value = String.Format("{0}; MultipleActiveResultSets = True ", value)
            End If
            FPOSDatabaseConnectionString = value
        End Set
    End Property
    Public Property POSDatabaseDownloadAll() As String
        Get
            Return FPOSDatabaseDownloadAll
        End Get
        Set(ByVal value As String)
            FPOSDatabaseDownloadAll = value
        End Set
    End Property
    Public Property POSDatabaseAutoSync() As String
        Get
            Return FPOSDatabaseAutoSync
        End Get
        Set(ByVal value As String)
            FPOSDatabaseAutoSync = value
        End Set
    End Property
    Public Property POSDatabaseAutoSyncInMinute() As Double
        Get
            Return FPOSDatabaseAutoSyncInMinute
        End Get
        Set(ByVal value As Double)
            FPOSDatabaseAutoSyncInMinute = value
        End Set
    End Property
    Public Property AcClientSocketDescription() As String
        Get
            Return FAcClientSocketDescription
        End Get
        Set(ByVal value As String)
            FAcClientSocketDescription = value
        End Set
    End Property
    Public Property TerminalID() As String
        Get
            Return FTerminalID
        End Get
        Set(ByVal value As String)
            FTerminalID = value
        End Set
    End Property
    Public Property EnableLogFile() As String
        Get
            Return FEnableLogFile
        End Get
        Set(ByVal value As String)
            FEnableLogFile = value
        End Set
    End Property
    Public Property ImageDownloadRowPerBatch() As String
        Get
            Return FImageDownloadRowPerBatch
        End Get
        Set(ByVal value As String)
            FImageDownloadRowPerBatch = value
        End Set
    End Property
    Public Property ImageUpdateRowPerBatch() As String
        Get
            Return FImageUpdateRowPerBatch
        End Get
        Set(ByVal value As String)
            FImageUpdateRowPerBatch = value
        End Set
    End Property
    Public Property MACAddress() As String
        Get
            Return FMACAddress
        End Get
        Set(ByVal value As String)
            FMACAddress = value
        End Set
    End Property
    Public Property AcLocationID() As String
        Get
            Return FAcLocationID
        End Get
        Set(ByVal value As String)
            FAcLocationID = value
        End Set
    End Property

    Public Property ClientSocketPort() As String
        Get
            Return FClientSocketPort
        End Get
        Set(ByVal value As String)
            FClientSocketPort = value
        End Set
    End Property
    Public Property AcServerConnectionName() As String
        Get
            Return FAcServerConnectionName
        End Get
        Set(ByVal value As String)
            FAcServerConnectionName = value
        End Set
    End Property
    Public Property AcServerIPHost() As String
        Get
            Return FAcServerIPHost
        End Get
        Set(ByVal value As String)
            FAcServerIPHost = value
        End Set
    End Property
    Public Property AcServerPort() As String
        Get
            Return FAcServerPort
        End Get
        Set(ByVal value As String)
            FAcServerPort = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the Integer field as text. CInt rounds numeric strings, so "2.5" is stored as 2 by
    ''' banker's rounding, while non-numeric text such as "" throws InvalidCastException.
    ''' </summary>
    Public Property AcServerSequenceNo() As String
        Get
            Return CStr(FAcServerSequenceNo)
        End Get
        Set(ByVal value As String)
            FAcServerSequenceNo = CInt(value)
        End Set
    End Property
    Public Property AcServerProtocol() As String
        Get
            Return FAcServerProtocol
        End Get
        Set(ByVal value As String)
            FAcServerProtocol = value
        End Set
    End Property
    Public Property IsRunScript_2017_1_0006() As String
        Get
            Return FIsRunScript_2017_1_0006
        End Get
        Set(ByVal value As String)
            FIsRunScript_2017_1_0006 = value
        End Set
    End Property
    Public Property IsRunScript_2018_3_0001() As String
        Get
            Return FIsRunScript_2018_3_0001
        End Get
        Set(ByVal value As String)
            FIsRunScript_2018_3_0001 = value
        End Set
    End Property
    Public Property IsRunScript_2018_3_0003() As String
        Get
            Return FIsRunScript_2018_3_0003
        End Get
        Set(ByVal value As String)
            FIsRunScript_2018_3_0003 = value
        End Set
    End Property
    Public Property IsRunScript_DynaMod_MultiThreadEnabled() As String
        Get
            Return FIsRunScript_DynaMod_MultiThreadEnabled
        End Get
        Set(ByVal value As String)
            FIsRunScript_DynaMod_MultiThreadEnabled = value
        End Set
    End Property
    Public Property SyncManagerName() As String
        Get
            Return FSyncManagerName
        End Get
        Set(ByVal value As String)
            FSyncManagerName = value
        End Set
    End Property
    ''' <summary>
    ''' Protected, so outside code must go through Instance. Only the file path is set here, and
    ''' every other property stays Nothing, False or 0 until RefreshProperty runs.
    ''' </summary>
    Protected Sub New()
        ' The path is the application directory joined with "SmartIMSClientSocket.dat" by a
        ' backslash, so the file is looked up next to the running executable.
        FDatasetFile = String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, "SmartIMSClientSocket", ".dat")
    End Sub
    ''' <summary>
    ''' Creates the instance on first call without loading the file; callers must run
    ''' RefreshProperty themselves before reading the cached values.
    ''' </summary>
    Public Shared Function Instance() As SmartClientEmbeddedDB
        If FInstance Is Nothing Then
            FInstance = New SmartClientEmbeddedDB
        End If
        Return FInstance
    End Function
    ''' <summary>
    ''' Loads the file and copies the first row of AcApplication and of AcServerConnection into the
    ''' properties. Both tables must exist and hold at least one row, or the resulting exception is
    ''' shown in a message box. Properties assigned before the failing line keep their new values,
    ''' while the later ones keep their old ones.
    ''' </summary>
    Public Sub RefreshProperty()
        Dim objXmlDataSet As New DataSet()
        Try
            ' The file is read through the shared instance's path, but the values are assigned to
            ' this object, so the two coincide only when called on Instance.
            objXmlDataSet.ReadXml(Instance.DatasetFile)
#Region "AcApplication Table (Server Info)"
            With objXmlDataSet.Tables("AcApplication")
                ' The columns read without a presence check are required: a missing one raises
                ' ArgumentException, which ends the refresh in the Catch block below.
                LastAcServerConnectionName = .Rows(0)("LastAcServerConnectionName").ToString
                ' Only the exact text "Y" enables remembering; "y", "" or any other value gives
                ' False.
                IsRememberLastLogin = If(.Rows(0)("RememberLastLogin").ToString.Equals("Y"), True, False)
                LastUserName = .Rows(0)("LastUserName").ToString
                LastPassword = .Rows(0)("LastPassword").ToString
                LastDatabaseName = .Rows(0)("LastDatabaseName").ToString
                AcClientSocketID = .Rows(0)("AcClientSocketID").ToString
                POSDatabaseInstance = .Rows(0)("POSDatabaseInstance").ToString
                POSDatabaseName = .Rows(0)("POSDatabaseName").ToString
                POSDatabaseUserName = .Rows(0)("POSDatabaseUserName").ToString
                POSDatabasePassword = .Rows(0)("POSDatabasePassword").ToString
                POSDatabaseIsIntegratedSecurity = .Rows(0)("POSDatabaseIsIntegratedSecurity").ToString
                ' Passing through the property setter means the cached connection string is
                ' already normalised to carry MultipleActiveResultSets, even though the file keeps
                ' the text as saved.
                POSDatabaseConnectionString = .Rows(0)("POSDatabaseConnectionString").ToString
                POSDatabaseDownloadAll = .Rows(0)("POSDatabaseDownloadAll").ToString
                POSDatabaseAutoSync = .Rows(0)("POSDatabaseAutoSync").ToString
                ' Unlike the ToString calls around it, this conversion needs a numeric cell; an
                ' empty or non-numeric value throws and stops the refresh here.
                POSDatabaseAutoSyncInMinute = Convert.ToDouble(.Rows(0)("POSDatabaseAutoSyncInMinute"))
                AcClientSocketDescription = .Rows(0)("AcClientSocketDescription").ToString
                TerminalID = .Rows(0)("TerminalID").ToString

                ' Columns from here on are optional, so a file saved before they existed still
                ' loads; each absent column gets a fixed default instead of an exception.
                If .Columns("EnableLogFile") IsNot Nothing Then
                    EnableLogFile = .Rows(0)("EnableLogFile").ToString
                Else
                    EnableLogFile = "N"
                End If

                ' CType on the cell needs a non-null value, whereas EnableLogFile above used
                ' ToString; a DBNull cell here would throw and end the refresh.
                If .Columns("ImageDownloadRowPerBatch") IsNot Nothing Then
                    ImageDownloadRowPerBatch = CType(.Rows(0)("ImageDownloadRowPerBatch"), String)
                Else
                    ' These defaults ("300" here, "50" below) are also what
                    ' WritePropertyServerConnectionDetail writes when it first adds the batch-size
                    ' columns, provided this refresh ran first.
                    ImageDownloadRowPerBatch = "300"
                End If

                If .Columns("ImageUpdateRowPerBatch") IsNot Nothing Then
                    ImageUpdateRowPerBatch = CType(.Rows(0)("ImageUpdateRowPerBatch"), String)
                Else
                    ImageUpdateRowPerBatch = "50"
                End If

                If .Columns("MACAddress") IsNot Nothing Then
                    MACAddress = CType(.Rows(0)("MACAddress"), String)
                Else
                    MACAddress = ""
                End If

                If .Columns("AcLocationID") IsNot Nothing Then
                    AcLocationID = CType(.Rows(0)("AcLocationID"), String)
                Else
                    AcLocationID = ""
                End If

                If .Columns("ClientSocketPort") IsNot Nothing Then
                    ClientSocketPort = CType(.Rows(0)("ClientSocketPort"), String)
                Else
                    ClientSocketPort = "18099"
                End If

                If .Columns("IsRunScript_2017_1_0006") IsNot Nothing Then
                    IsRunScript_2017_1_0006 = CType(.Rows(0)("IsRunScript_2017_1_0006"), String)
                Else
                    IsRunScript_2017_1_0006 = "N"
                End If

                If .Columns("IsRunScript_2018_3_0001") IsNot Nothing Then
                    IsRunScript_2018_3_0001 = CType(.Rows(0)("IsRunScript_2018_3_0001"), String)
                Else
                    IsRunScript_2018_3_0001 = "N"
                End If

                If .Columns("IsRunScript_2018_3_0003") IsNot Nothing Then
                    IsRunScript_2018_3_0003 = CType(.Rows(0)("IsRunScript_2018_3_0003"), String)
                Else
                    IsRunScript_2018_3_0003 = "N"
                End If
                If .Columns("IsRunScript_DynaMod_MultiThreadEnabled") IsNot Nothing Then
                    IsRunScript_DynaMod_MultiThreadEnabled = CType(.Rows(0)("IsRunScript_DynaMod_MultiThreadEnabled"), String)
                Else
                    IsRunScript_DynaMod_MultiThreadEnabled = "N"
                End If
                If .Columns("SyncManagerName") IsNot Nothing Then
                    SyncManagerName = .Rows(0)("SyncManagerName").ToString
                Else
                    ' The same default name is written by WritePropertyServerConnectionSetting
                    ' when it is given an empty name, so reading and writing agree on it.
                    SyncManagerName = "cli40040DownloadUpload"
                End If
            End With
#End Region
#Region "AcServerConnection Table (Server Info)"
            ' Only the first server connection row is used; any further rows in this table are
            ' ignored.
            With objXmlDataSet.Tables("AcServerConnection")
                AcServerConnectionName = .Rows(0)("AcServerConnectionName").ToString
                AcServerIPHost = .Rows(0)("AcServerIPHost").ToString
                AcServerPort = .Rows(0)("AcServerPort").ToString
                ' Going through Convert.ToInt32 and then CStr lets the String-typed property
                ' setter parse it back with CInt. A cell holding "3" ends up as the Integer 3.
                AcServerSequenceNo = CStr(Convert.ToInt32(.Rows(0)("AcServerSequenceNo")))
                AcServerProtocol = .Rows(0)("AcServerProtocol").ToString
            End With
#End Region

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "RefreshProperty Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Saves the last login details and always sets RememberLastLogin to "Y". Missing optional
    ''' columns are added before being filled. If any step throws, the file is not rewritten,
    ''' because WriteXml is the last statement in the Try block.
    ''' </summary>
    Public Sub WritePropertyServerConnectionDetail(ByVal strLastConnectAcServerConnectionName As String, ByVal strLastDatabaseName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strEnableLogFile As String, ByVal strSyncManagerName As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            With objXmlDataSet.Tables("AcApplication")
                .Rows(0)("LastAcServerConnectionName") = strLastConnectAcServerConnectionName
                .Rows(0)("LastDatabaseName") = strLastDatabaseName
                .Rows(0)("RememberLastLogin") = "Y"
                .Rows(0)("LastUserName") = strUserName
                .Rows(0)("LastPassword") = strPassword
                ' Adding the column first lets an older file without it accept the value; the
                ' assignment is the same in both branches.
                If .Columns("EnableLogFile") IsNot Nothing Then
                    .Rows(0)("EnableLogFile") = strEnableLogFile
                Else
                    Dim objNewColumn As DataColumn = New DataColumn("EnableLogFile", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    .Rows(0)("EnableLogFile") = strEnableLogFile
                End If

                ' The batch-size columns are only created and seeded here, never overwritten. An
                ' existing file keeps its values. A new column takes the cached property, which is
                ' Nothing unless RefreshProperty ran first.
                If .Columns("ImageDownloadRowPerBatch") Is Nothing Then
                    Dim objNewColumn2ImageDownload As DataColumn = New DataColumn("ImageDownloadRowPerBatch", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn2ImageDownload)
                    .Rows(0)("ImageDownloadRowPerBatch") = ImageDownloadRowPerBatch
                End If

                If .Columns("ImageUpdateRowPerBatch") Is Nothing Then
                    Dim objNewColumn2ImageUpdate As DataColumn = New DataColumn("ImageUpdateRowPerBatch", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn2ImageUpdate)
                    .Rows(0)("ImageUpdateRowPerBatch") = ImageUpdateRowPerBatch
                End If
                If .Columns("SyncManagerName") IsNot Nothing Then
                    .Rows(0)("SyncManagerName") = strSyncManagerName
                Else
                    Dim objNewColumn As DataColumn = New DataColumn("SyncManagerName", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    .Rows(0)("SyncManagerName") = strSyncManagerName
                End If
            End With
            ' Marks all rows unchanged so the dataset holds just current values before the whole
            ' file is overwritten.
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyServerConnectionDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Saves only the log-file flag and the sync manager name, adding either column when the file
    ''' lacks it. Failures are written to the log instead of shown, so the user sees nothing when
    ''' saving fails.
    ''' </summary>
    Public Sub WritePropertyServerConnectionSetting(ByVal strEnableLogFile As String, ByVal strSyncManagerName As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            With objXmlDataSet.Tables("AcApplication")
                If .Columns("EnableLogFile") IsNot Nothing Then
                    ' In Visual Basic, Nothing compares equal to "", so both an empty and a
                    ' Nothing argument fall back to "N".
                    If strEnableLogFile <> "" Then
                        .Rows(0)("EnableLogFile") = strEnableLogFile
                    Else
                        .Rows(0)("EnableLogFile") = "N"
                    End If
                Else
                    Dim objNewColumn As DataColumn = New DataColumn("EnableLogFile", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    If strEnableLogFile <> "" Then
                        .Rows(0)("EnableLogFile") = strEnableLogFile
                    Else
                        .Rows(0)("EnableLogFile") = "N"
                    End If
                End If
                If .Columns("SyncManagerName") IsNot Nothing Then
                    ' An empty or Nothing name is replaced by the same default that
                    ' RefreshProperty uses when the column is missing.
                    If strSyncManagerName <> "" Then
                        .Rows(0)("SyncManagerName") = strSyncManagerName
                    Else
                        .Rows(0)("SyncManagerName") = "cli40040DownloadUpload"
                    End If
                Else
                    Dim objNewColumn As DataColumn = New DataColumn("SyncManagerName", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    If strSyncManagerName <> "" Then
                        .Rows(0)("SyncManagerName") = strSyncManagerName
                    Else
                        .Rows(0)("SyncManagerName") = "cli40040DownloadUpload"
                    End If
                End If
            End With
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to save the settings EnableLogFile, SyncManagerName. {0}", ex.Message), "WritePropertyServerConnectionSetting", "", "")
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the first AcServerConnection row with the new server details and resets its
    ''' sequence number to 0. The row must already exist; a file without it raises an error that is
    ''' shown in a message box.
    ''' </summary>
    Public Sub WritePropertyServerRegisterDetail(ByVal strAcServerConnectionName As String, ByVal strAcServerProtocol As String, ByVal strAcServerIPHost As String, ByVal strAcServerPort As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            With objXmlDataSet.Tables("AcServerConnection")
                .Rows(0)("AcServerConnectionName") = strAcServerConnectionName
                .Rows(0)("AcServerIPHost") = strAcServerIPHost
                .Rows(0)("AcServerPort") = strAcServerPort
                .Rows(0)("AcServerSequenceNo") = 0
                .Rows(0)("AcServerProtocol") = strAcServerProtocol
            End With
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyServerRegisterDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the client registration and the local network address in the first AcApplication row.
    ''' With IsSkipPort set to True, strClientSocketPort is ignored and any stored port is left as
    ''' it was.
    ''' </summary>
    Public Sub WritePropertyClientSocketRegistrationDetail(ByVal strAcClientSocketID As String, ByVal strAcClientSocketDescription As String, _
                                                           ByVal strTerminalID As String, ByVal strAcLocationID As String, ByVal strClientSocketPort As String, Optional ByVal IsSkipPort As Boolean = False)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            Dim tMACAddress As String = ""
            Dim ni As System.Net.NetworkInformation.NetworkInterface = Nothing
            ' Takes the first interface, in the order the system lists them, that has a non-empty
            ' physical address. Interfaces with an empty address, such as loopback, are skipped.
            ' If none qualifies, an empty string is stored.
            For Each ni In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If ni.GetPhysicalAddress.ToString <> "" Then
                    ' PhysicalAddress.ToString gives the hex bytes without separators, so this is
                    ' a plain run of hex digits.
                    tMACAddress = ni.GetPhysicalAddress.ToString
                    Exit For
                End If
            Next

            ' The network lookup runs before the file is read, so a failure in either step lands
            ' in the same Catch block and nothing is saved.
            objXmlDataSet.ReadXml(Instance.DatasetFile)

            With objXmlDataSet.Tables("AcApplication")
                .Rows(0)("AcClientSocketID") = strAcClientSocketID
                .Rows(0)("AcClientSocketDescription") = strAcClientSocketDescription
                .Rows(0)("TerminalID") = strTerminalID
                ' Both branches write the same value; the only difference is that an older file
                ' gets the column added first.
                If .Columns("MACAddress") Is Nothing Then
                    Dim objNewColumn As DataColumn = New DataColumn("MACAddress", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    .Rows(0)("MACAddress") = tMACAddress
                Else
                    .Rows(0)("MACAddress") = tMACAddress
                End If
                If .Columns("AcLocationID") Is Nothing Then
                    Dim objNewColumn As DataColumn = New DataColumn("AcLocationID", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    .Rows(0)("AcLocationID") = strAcLocationID
                Else
                    .Rows(0)("AcLocationID") = strAcLocationID
                End If
                ' When the port is skipped and the column does not exist, no column is added, and
                ' RefreshProperty then reports the default port instead.
                If Not IsSkipPort Then
                    If .Columns("ClientSocketPort") Is Nothing Then
                        Dim objNewColumn As DataColumn = New DataColumn("ClientSocketPort", Type.GetType("System.String"))
                        objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                        .Rows(0)("ClientSocketPort") = strClientSocketPort
                    Else
                        .Rows(0)("ClientSocketPort") = strClientSocketPort
                    End If
                End If

            End With
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertySocketRegistrationInformation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Overload that updates only the client socket port, adding the column for files created
    ''' before it existed; the other registration fields are left untouched.
    ''' </summary>
    Public Sub WritePropertyClientSocketRegistrationDetail(ByVal strClientSocketPort As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            Dim tMACAddress As String = ""
            Dim ni As System.Net.NetworkInformation.NetworkInterface = Nothing
            For Each ni In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If ni.GetPhysicalAddress.ToString <> "" Then
                    tMACAddress = ni.GetPhysicalAddress.ToString
                    Exit For
                End If
            Next

            objXmlDataSet.ReadXml(Instance.DatasetFile)

            With objXmlDataSet.Tables("AcApplication")

                If .Columns("ClientSocketPort") Is Nothing Then
                    Dim objNewColumn As DataColumn = New DataColumn("ClientSocketPort", Type.GetType("System.String"))
                    objXmlDataSet.Tables("AcApplication").Columns.Add(objNewColumn)
                    .Rows(0)("ClientSocketPort") = strClientSocketPort
                Else
                    .Rows(0)("ClientSocketPort") = strClientSocketPort
                End If

            End With
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertySocketRegistrationInformation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the POS database details as given. The connection string is saved raw, so the
    ''' MultipleActiveResultSets rewrite is applied only when the value is later read back through
    ''' the POSDatabaseConnectionString property.
    ''' </summary>
    Public Sub WritePropertyPOSConnectionDetail(ByVal strDatabaseInstanceName As String, ByVal strDatabaseName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strIsIntegratedSecurity As String, ByVal strConnectionString As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            With objXmlDataSet.Tables("AcApplication")
                .Rows(0)("POSDatabaseInstance") = strDatabaseInstanceName
                .Rows(0)("POSDatabaseName") = strDatabaseName
                .Rows(0)("POSDatabaseUserName") = strUserName
                .Rows(0)("POSDatabasePassword") = strPassword
                .Rows(0)("POSDatabaseIsIntegratedSecurity") = strIsIntegratedSecurity
                .Rows(0)("POSDatabaseConnectionString") = strConnectionString
            End With
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyPOSConnectionDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    Public Sub WritePropertyPOSSynchronizeDetail(ByVal strFreshDownloadAll As String, ByVal strAutoResync As String, ByVal fSyncInMinute As Double)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            With objXmlDataSet.Tables("AcApplication")
                .Rows(0)("POSDatabaseDownloadAll") = strFreshDownloadAll
                .Rows(0)("POSDatabaseAutoSync") = strAutoResync
                .Rows(0)("POSDatabaseAutoSyncInMinute") = fSyncInMinute
            End With
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyPOSSynchronizeDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the updater path, first adding the column if the file lacks it; the read side is
    ''' retrieveSmartUpdaterPath.
    ''' </summary>
    Public Sub UpdateSmartUpdaterPath(ByVal strSmartUpdaterPath As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            If Not objXmlDataSet.Tables("AcApplication").Columns.Contains("SmartUpdaterPath") Then
                ' Columns.Add with only a name creates a String column, matching the type used for
                ' the other added columns.
                objXmlDataSet.Tables("AcApplication").Columns.Add("SmartUpdaterPath")
            End If
            objXmlDataSet.Tables("AcApplication").Rows(0)("SmartUpdaterPath") = strSmartUpdaterPath
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets the same flag value in all three dated run-script columns at once, adding each missing
    ''' column, with "N" when no argument is given. The DynaMod flag is not touched here; it is
    ''' written through WritePropertyDynaModRunScript.
    ''' </summary>
    Public Sub WritePropertyPOSRunScript(Optional ByVal strIsRunScript As String = "N")
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            If Not objXmlDataSet.Tables("AcApplication").Columns.Contains("IsRunScript_2017_1_0006") Then
                objXmlDataSet.Tables("AcApplication").Columns.Add("IsRunScript_2017_1_0006")
            End If
            objXmlDataSet.Tables("AcApplication").Rows(0)("IsRunScript_2017_1_0006") = strIsRunScript
            If Not objXmlDataSet.Tables("AcApplication").Columns.Contains("IsRunScript_2018_3_0001") Then
                objXmlDataSet.Tables("AcApplication").Columns.Add("IsRunScript_2018_3_0001")
            End If
            objXmlDataSet.Tables("AcApplication").Rows(0)("IsRunScript_2018_3_0001") = strIsRunScript
            If Not objXmlDataSet.Tables("AcApplication").Columns.Contains("IsRunScript_2018_3_0003") Then
                objXmlDataSet.Tables("AcApplication").Columns.Add("IsRunScript_2018_3_0003")
            End If
            objXmlDataSet.Tables("AcApplication").Rows(0)("IsRunScript_2018_3_0003") = strIsRunScript
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Generic flag writer for any column name. When called with
    ''' "IsRunScript_DynaMod_MultiThreadEnabled" it feeds the value that RefreshProperty reads into
    ''' the matching property.
    ''' </summary>
    Public Sub WritePropertyDynaModRunScript(ByVal strColumnName As String, ByVal strIsRunScript As String)
        Dim objXmlDataSet As DataSet = New DataSet()
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)

            Dim intColumn As Integer = objXmlDataSet.Tables("AcApplication").Columns.IndexOf(strColumnName)
            ' IndexOf returns -1 when the column is absent, so the column is added only then; an
            ' existing column is simply overwritten.
            If (intColumn < 0) Then
                objXmlDataSet.Tables("AcApplication").Columns.Add(strColumnName)
            End If
            objXmlDataSet.Tables("AcApplication").Rows(0)(strColumnName) = strIsRunScript
            objXmlDataSet.AcceptChanges()
            objXmlDataSet.WriteXml(Instance.DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objXmlDataSet.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Reads the updater path straight from the file rather than from a cached property. A missing
    ''' file, table, row or column yields String.Empty, because every failure is caught. A DBNull
    ''' cell also yields an empty string through ToString.
    ''' </summary>
    Public Function retrieveSmartUpdaterPath() As String
        Dim objXmlDataSet As DataSet = New DataSet()
        Dim folderName As String = String.Empty
        Try
            objXmlDataSet.ReadXml(Instance.DatasetFile)
            folderName = objXmlDataSet.Tables("AcApplication").Rows(0).Item("SmartUpdaterPath").ToString
        Catch ex As Exception
            ' The Finally block still disposes the dataset before this value is returned.
            Return String.Empty
        Finally
            objXmlDataSet.Dispose()
        End Try
        Return folderName
    End Function
End Class
