Option Strict Off

Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Data

''' <summary>
''' Keeps the client's settings as an in-memory cache of an XML dataset file with two tables,
''' AcApplication and AcServerConnection, each read from its first row only. RefreshProperty fills
''' the properties from the file. Every Write and Update method instead reopens the file, edits row
''' 0 and overwrites the whole file without touching the cached properties, so a caller must call
''' RefreshProperty again to see what it just saved. Each file operation catches its own exceptions,
''' so none reaches the caller.
''' </summary>
Public Class SmartClientEmbeddedDB
    ''' <summary>
    ''' Backing field for the single shared instance; it stays Nothing until Instance is first
    ''' called.
    ''' </summary>
    Private Shared FInstance As SmartClientEmbeddedDB
    ''' <summary>
    ''' Default path is the application's directory joined with "SmartIMSClientSocket.dat", e.g.
    ''' "&lt;dir&gt;\SmartIMSClientSocket.dat". The content is read and written with the DataSet XML
    ''' methods, so the extension says nothing about the format. Every file method uses this value
    ''' on the shared instance, so changing DatasetFile there redirects all later reads and writes.
    ''' </summary>
    Private FDatasetFile As String = String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, "SmartIMSClientSocket", ".dat")
    Private FLastAcServerConnectionName As String
    Private FIsRememberLastLogin As Boolean

    Private FLastUserName As String
    Private FLastPassword As String
    Private FLastDatabaseName As String

    Private FAcClientSocketID As String
    Private FPOSDatabaseInstance As String
    Private FPOSDatabaseName As String
    Private FPOSDatabaseUserName As String
    Private FPOSDatabasePassword As String
    Private FPOSDatabaseIsIntegratedSecurity As String
    Private FPOSDatabaseConnectionString As String
    Private FPOSDatabaseDownloadAll As String
    Private FPOSDatabaseAutoSync As String
    Private FPOSDatabaseAutoSyncInMinute As Double
    Private FAcClientSocketDescription As String
    Private FTerminalID As String
    Private FEnableLogFile As String
    Private FImageDownloadRowPerBatch As String
    Private FImageUpdateRowPerBatch As String
    Private FMACAddress As String
    Private FAcLocationID As String
    Private FSyncManagerName As String
    Private FClientSocketPort As String
    Private FAcServerConnectionName As String
    Private FAcServerIPHost As String
    Private FAcServerPort As String
    ''' <summary>
    ''' Stored as Integer although its property exposes String; the conversions happen implicitly
    ''' under Option Strict Off.
    ''' </summary>
    Private FAcServerSequenceNo As Integer
    Private FAcServerProtocol As String
    Private FIsRunScript_2017_1_0006 As String
    Private FIsRunScript_2018_3_0001 As String
    Private FIsRunScript_2018_3_0003 As String

    Public Property DatasetFile() As String
        Get
            Return FDatasetFile
        End Get
        Set(ByVal Value As String)
            FDatasetFile = Value
        End Set
    End Property

    Public Property LastAcServerConnectionName() As String
        Get
            Return FLastAcServerConnectionName
        End Get
        Set(ByVal Value As String)
            FLastAcServerConnectionName = Value
        End Set
    End Property

    Public Property IsRememberLastLogin() As Boolean
        Get
            Return FIsRememberLastLogin
        End Get
        Set(ByVal Value As Boolean)
            FIsRememberLastLogin = Value
        End Set
    End Property

    Public Property LastUserName() As String
        Get
            Return FLastUserName
        End Get
        Set(ByVal Value As String)
            FLastUserName = Value
        End Set
    End Property

    Public Property LastPassword() As String
        Get
            Return FLastPassword
        End Get
        Set(ByVal Value As String)
            FLastPassword = Value
        End Set
    End Property
    Public Property LastDatabaseName() As String
        Get
            Return FLastDatabaseName
        End Get
        Set(ByVal Value As String)
            FLastDatabaseName = Value
        End Set
    End Property
    Public Property AcClientSocketID() As String
        Get
            Return FAcClientSocketID
        End Get
        Set(ByVal Value As String)
            FAcClientSocketID = Value
        End Set
    End Property
    Public Property POSDatabaseInstance() As String
        Get
            Return FPOSDatabaseInstance
        End Get
        Set(ByVal Value As String)
            FPOSDatabaseInstance = Value
        End Set
    End Property
    Public Property POSDatabaseName() As String
        Get
            Return FPOSDatabaseName
        End Get
        Set(ByVal Value As String)
            FPOSDatabaseName = Value
        End Set
    End Property
    Public Property POSDatabaseUserName() As String
        Get
            Return FPOSDatabaseUserName
        End Get
        Set(ByVal Value As String)
            FPOSDatabaseUserName = Value
        End Set
    End Property
    Public Property POSDatabasePassword() As String
        Get
            Return FPOSDatabasePassword
        End Get
        Set(ByVal Value As String)
            FPOSDatabasePassword = Value
        End Set
    End Property
    Public Property POSDatabaseIsIntegratedSecurity() As String
        Get
            Return FPOSDatabaseIsIntegratedSecurity
        End Get
        Set(ByVal Value As String)
            FPOSDatabaseIsIntegratedSecurity = Value
        End Set
    End Property
    Public Property POSDatabaseConnectionString() As String
        Get
            ' The getter normalizes the stored field on every read and writes the result back, so
            ' a value assigned directly to the field changes the first time it is read. Nothing is
            ' returned unchanged, since Replace on it would fail.
            If FPOSDatabaseConnectionString Is Nothing Then
                Return FPOSDatabaseConnectionString
            End If
            ' The match is exact and sensitive to case and spaces: "Data Source=X;Asynchronous
            ' Processing = True" becomes "Data Source=X;MultipleActiveResultSets = True", while
            ' "Asynchronous Processing=True" is left as is.
            FPOSDatabaseConnectionString = FPOSDatabaseConnectionString.Replace("Asynchronous Processing = True", "MultipleActiveResultSets = True")
            ' Appends the setting when the key is absent: "Data Source=X" becomes "Data Source=X;
            ' MultipleActiveResultSets = True ". Contains is case-sensitive, so a lower-case key
            ' does not stop the append. Once the key is present, repeated reads add nothing more.
            If FPOSDatabaseConnectionString.Contains("MultipleActiveResultSets") = False Then
                FPOSDatabaseConnectionString = String.Format("{0}; MultipleActiveResultSets = True ", FPOSDatabaseConnectionString)
            End If
            Return FPOSDatabaseConnectionString
        End Get
        Set(ByVal Value As String)
            ' Applies the same normalization as the getter, on assignment. Value must not be
            ' Nothing here; RefreshProperty always passes a ToString result, so it never is. The
            ' file itself keeps whatever raw string WritePropertyPOSConnectionDetail saved; only
            ' this cached copy is normalized.
            Value = Value.Replace("Asynchronous Processing = True", "MultipleActiveResultSets = True")
            If Value.Contains("MultipleActiveResultSets") = False Then
                Value = String.Format("{0}; MultipleActiveResultSets = True ", Value)
            End If
            FPOSDatabaseConnectionString = Value
        End Set
    End Property
    Public Property POSDatabaseDownloadAll() As String
        Get
            Return FPOSDatabaseDownloadAll
        End Get
        Set(ByVal Value As String)
            FPOSDatabaseDownloadAll = Value
        End Set
    End Property
    Public Property POSDatabaseAutoSync() As String
        Get
            Return FPOSDatabaseAutoSync
        End Get
        Set(ByVal Value As String)
            FPOSDatabaseAutoSync = Value
        End Set
    End Property
    Public Property POSDatabaseAutoSyncInMinute() As Double
        Get
            Return FPOSDatabaseAutoSyncInMinute
        End Get
        Set(ByVal Value As Double)
            FPOSDatabaseAutoSyncInMinute = Value
        End Set
    End Property
    Public Property AcClientSocketDescription() As String
        Get
            Return FAcClientSocketDescription
        End Get
        Set(ByVal Value As String)
            FAcClientSocketDescription = Value
        End Set
    End Property
    Public Property TerminalID() As String
        Get
            Return FTerminalID
        End Get
        Set(ByVal Value As String)
            FTerminalID = Value
        End Set
    End Property
    Public Property EnableLogFile() As String
        Get
            Return FEnableLogFile
        End Get
        Set(ByVal Value As String)
            FEnableLogFile = Value
        End Set
    End Property
    Public Property ImageDownloadRowPerBatch() As String
        Get
            Return FImageDownloadRowPerBatch
        End Get
        Set(ByVal Value As String)
            FImageDownloadRowPerBatch = Value
        End Set
    End Property
    Public Property ImageUpdateRowPerBatch() As String
        Get
            Return FImageUpdateRowPerBatch
        End Get
        Set(ByVal Value As String)
            FImageUpdateRowPerBatch = Value
        End Set
    End Property
    Public Property MACAddress() As String
        Get
            Return FMACAddress
        End Get
        Set(ByVal Value As String)
            FMACAddress = Value
        End Set
    End Property
    Public Property AcLocationID() As String
        Get
            Return FAcLocationID
        End Get
        Set(ByVal Value As String)
            FAcLocationID = Value
        End Set
    End Property
    Public Property ClientSocketPort() As String
        Get
            Return FClientSocketPort
        End Get
        Set(ByVal Value As String)
            FClientSocketPort = Value
        End Set
    End Property

    '' Getting all server connection setting from dataset
    Public Property AcServerConnectionName() As String
        Get
            Return FAcServerConnectionName
        End Get
        Set(ByVal Value As String)
            FAcServerConnectionName = Value
        End Set
    End Property
    Public Property AcServerIPHost() As String
        Get
            Return FAcServerIPHost
        End Get
        Set(ByVal Value As String)
            FAcServerIPHost = Value
        End Set
    End Property
    Public Property AcServerPort() As String
        Get
            Return FAcServerPort
        End Get
        Set(ByVal Value As String)
            FAcServerPort = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting converts the string to Integer, so a non-numeric value throws InvalidCastException.
    ''' Reading returns the integer's text, e.g. 0 gives "0".
    ''' </summary>
    Public Property AcServerSequenceNo() As String
        Get
            Return FAcServerSequenceNo
        End Get
        Set(ByVal Value As String)
            FAcServerSequenceNo = Value
        End Set
    End Property
    Public Property AcServerProtocol() As String
        Get
            Return FAcServerProtocol
        End Get
        Set(ByVal Value As String)
            FAcServerProtocol = Value
        End Set
    End Property

    Public Property IsRunScript_2017_1_0006() As String
        Get
            Return FIsRunScript_2017_1_0006
        End Get
        Set(ByVal Value As String)
            FIsRunScript_2017_1_0006 = Value
        End Set
    End Property
    Public Property IsRunScript_2018_3_0001() As String
        Get
            Return FIsRunScript_2018_3_0001
        End Get
        Set(ByVal Value As String)
            FIsRunScript_2018_3_0001 = Value
        End Set
    End Property
    Public Property IsRunScript_2018_3_0003() As String
        Get
            Return FIsRunScript_2018_3_0003
        End Get
        Set(ByVal Value As String)
            FIsRunScript_2018_3_0003 = Value
        End Set
    End Property



    Public Property SyncManagerName() As String
        Get
            Return FSyncManagerName
        End Get
        Set(ByVal Value As String)
            FSyncManagerName = Value
        End Set
    End Property


    ''' <summary>
    ''' Protected, so code outside the class hierarchy must go through Instance to get the object.
    ''' </summary>
    Protected Sub New()

    End Sub

    ' Only one instance of class
    Public Shared Function Instance() As SmartClientEmbeddedDB
        ' Creates the object lazily on the first call; every later call returns that same object.
        If FInstance Is Nothing Then
            FInstance = New SmartClientEmbeddedDB
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' Loads both tables from the file and copies row 0 of each into the properties. Columns read
    ''' without a guard must exist, and each table needs at least one row. Otherwise the exception
    ''' is shown in a message box and the method returns: properties assigned before the failure are
    ''' already changed, and the rest keep their earlier values.
    ''' </summary>
    Public Sub RefreshProperty()
        Dim objDs As New DataSet
        Try
            ' ReadXml infers the schema from the data, so columns come back as strings unless the
            ' file carries an inline schema; the later ToString and Convert calls work from that.
            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")


            Me.LastAcServerConnectionName = dtApplication.Rows(0).Item("LastAcServerConnectionName").ToString
            ' Only the exact text "Y" turns this on; "y", "Yes" or an empty cell all give False.
            Me.IsRememberLastLogin = If(dtApplication.Rows(0).Item("RememberLastLogin").ToString.Equals("Y"), True, False)
            Me.LastUserName = dtApplication.Rows(0).Item("LastUserName").ToString
            Me.LastPassword = dtApplication.Rows(0).Item("LastPassword").ToString
            Me.LastDatabaseName = dtApplication.Rows(0).Item("LastDatabaseName").ToString
            Me.AcClientSocketID = dtApplication.Rows(0).Item("AcClientSocketID").ToString
            Me.POSDatabaseInstance = dtApplication.Rows(0).Item("POSDatabaseInstance").ToString
            Me.POSDatabaseName = dtApplication.Rows(0).Item("POSDatabaseName").ToString
            Me.POSDatabaseUserName = dtApplication.Rows(0).Item("POSDatabaseUserName").ToString
            Me.POSDatabasePassword = dtApplication.Rows(0).Item("POSDatabasePassword").ToString
            Me.POSDatabaseIsIntegratedSecurity = dtApplication.Rows(0).Item("POSDatabaseIsIntegratedSecurity").ToString
            ' Goes through the property setter, so the cached string is normalized for
            ' MultipleActiveResultSets as it is loaded.
            Me.POSDatabaseConnectionString = dtApplication.Rows(0).Item("POSDatabaseConnectionString").ToString
            Me.POSDatabaseDownloadAll = dtApplication.Rows(0).Item("POSDatabaseDownloadAll").ToString
            Me.POSDatabaseAutoSync = dtApplication.Rows(0).Item("POSDatabaseAutoSync").ToString
            Me.POSDatabaseAutoSyncInMinute = Convert.ToDouble(dtApplication.Rows(0).Item("POSDatabaseAutoSyncInMinute"))
            Me.AcClientSocketDescription = dtApplication.Rows(0).Item("AcClientSocketDescription").ToString
            Me.TerminalID = dtApplication.Rows(0).Item("TerminalID").ToString
            ' Columns from here on may be absent in older files. Each absent one gets a fixed
            ' default instead of an error, and the Write methods add several of these columns to
            ' the file when they next save.
            If dtApplication.Columns("EnableLogFile") IsNot Nothing Then
                Me.EnableLogFile = dtApplication.Rows(0).Item("EnableLogFile").ToString
            Else
                Me.EnableLogFile = "N"
            End If
            If dtApplication.Columns("ImageDownloadRowPerBatch") IsNot Nothing Then
                ' Unlike the reads above, this takes the cell without ToString and relies on the
                ' implicit conversion that Option Strict Off allows.
                Me.ImageDownloadRowPerBatch = dtApplication.Rows(0).Item("ImageDownloadRowPerBatch")
            Else
                Me.ImageDownloadRowPerBatch = "300"
            End If
            If dtApplication.Columns("ImageUpdateRowPerBatch") IsNot Nothing Then
                Me.ImageUpdateRowPerBatch = dtApplication.Rows(0).Item("ImageUpdateRowPerBatch")
            Else
                Me.ImageUpdateRowPerBatch = "50"
            End If
            If dtApplication.Columns("MACAddress") IsNot Nothing Then
                Me.MACAddress = dtApplication.Rows(0).Item("MACAddress")
            Else
                Me.MACAddress = ""
            End If
            If dtApplication.Columns("AcLocationID") IsNot Nothing Then
                Me.AcLocationID = dtApplication.Rows(0).Item("AcLocationID")
            Else
                Me.AcLocationID = ""
            End If
            If dtApplication.Columns("ClientSocketPort") IsNot Nothing Then
                Me.ClientSocketPort = dtApplication.Rows(0).Item("ClientSocketPort")
            Else
                Me.ClientSocketPort = "18099"
            End If

            If dtApplication.Columns("IsRunScript_2017_1_0006") IsNot Nothing Then
                Me.IsRunScript_2017_1_0006 = dtApplication.Rows(0).Item("IsRunScript_2017_1_0006")
            Else
                Me.IsRunScript_2017_1_0006 = "N"
            End If
            If dtApplication.Columns("IsRunScript_2018_3_0001") IsNot Nothing Then
                Me.IsRunScript_2018_3_0001 = dtApplication.Rows(0).Item("IsRunScript_2018_3_0001")
            Else
                Me.IsRunScript_2018_3_0001 = "N"
            End If
            If dtApplication.Columns("IsRunScript_2018_3_0003") IsNot Nothing Then
                Me.IsRunScript_2018_3_0003 = dtApplication.Rows(0).Item("IsRunScript_2018_3_0003")
            Else
                Me.IsRunScript_2018_3_0003 = "N"
            End If
            If dtApplication.Columns("SyncManagerName") IsNot Nothing Then
                Me.SyncManagerName = dtApplication.Rows(0).Item("SyncManagerName").ToString
            Else
                ' This is the same default that WritePropertyServerConnectionSetting writes for an
                ' empty name, so a missing column and an empty input end with the same value.
                Me.SyncManagerName = "cli40040DownloadUpload"
            End If

            dtApplication = Nothing


            ' Only row 0 of AcServerConnection is used; any further rows in the file are ignored.
            Dim dtServerConnection As DataTable = objDs.Tables("AcServerConnection")

            Me.AcServerConnectionName = dtServerConnection.Rows(0).Item("AcServerConnectionName").ToString
            Me.AcServerIPHost = dtServerConnection.Rows(0).Item("AcServerIPHost").ToString
            Me.AcServerPort = dtServerConnection.Rows(0).Item("AcServerPort").ToString
            ' Goes through the String property, so the Int32 is converted to text and then back
            ' into the Integer field.
            Me.AcServerSequenceNo = Convert.ToInt32(dtServerConnection.Rows(0).Item("AcServerSequenceNo"))
            Me.AcServerProtocol = dtServerConnection.Rows(0).Item("AcServerProtocol").ToString

            dtServerConnection = Nothing
        Catch ex As Exception
            ' Errors here are reported only through a message box, not through the file log that
            ' WritePropertyServerConnectionSetting uses.
            MessageBox.Show(ex.ToString, "RefreshProperty Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            ' Runs on both success and failure; the Return in the Catch does not skip it.
            objDs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Saves the last login details into AcApplication row 0 and always sets RememberLastLogin to
    ''' "Y". EnableLogFile and SyncManagerName are written as given, even when empty, and their
    ''' columns are created first when missing.
    ''' </summary>
    Public Sub WritePropertyServerConnectionDetail(ByVal strLastConnectAcServerConnectionName As String, ByVal strLastDatabaseName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strEnableLogFile As String, ByVal strSyncManagerName As String)
        Dim objDs As New DataSet
        Try
            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")

            dtApplication.Rows(0)("LastAcServerConnectionName") = strLastConnectAcServerConnectionName
            dtApplication.Rows(0)("LastDatabaseName") = strLastDatabaseName
            dtApplication.Rows(0)("RememberLastLogin") = "Y"
            dtApplication.Rows(0)("LastUserName") = strUserName
            dtApplication.Rows(0)("LastPassword") = strPassword
            If dtApplication.Columns("EnableLogFile") IsNot Nothing Then
                dtApplication.Rows(0)("EnableLogFile") = strEnableLogFile
            Else
                Dim dtColumn As New DataColumn("EnableLogFile", Type.GetType("System.String"))
                ' objDs.Tables("AcApplication") is the same table that dtApplication points to, so
                ' the new column can be used on Rows(0) straight away.
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("EnableLogFile") = strEnableLogFile
            End If
            ' These two columns are only created, never overwritten. When absent, they are added
            ' and filled from the cached properties, i.e. whatever RefreshProperty last loaded,
            ' such as its defaults "300" and "50".
            If dtApplication.Columns("ImageDownloadRowPerBatch") Is Nothing Then
                Dim dtColumn As New DataColumn("ImageDownloadRowPerBatch", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("ImageDownloadRowPerBatch") = Me.ImageDownloadRowPerBatch
            End If
            If dtApplication.Columns("ImageUpdateRowPerBatch") Is Nothing Then
                Dim dtColumn As New DataColumn("ImageUpdateRowPerBatch", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("ImageUpdateRowPerBatch") = Me.ImageUpdateRowPerBatch
            End If
            If dtApplication.Columns("SyncManagerName") IsNot Nothing Then
                dtApplication.Rows(0)("SyncManagerName") = strSyncManagerName
            Else
                Dim dtColumn As New DataColumn("SyncManagerName", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("SyncManagerName") = strSyncManagerName
            End If
            dtApplication = Nothing

            ' Marks all rows unchanged before the whole file is overwritten with the current data.
            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)


        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyServerConnectionDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves only the logging flag and the sync manager name, using defaults for empty input. In
    ''' VB, Nothing compares equal to "", so a Nothing argument also gets the default: ("", Nothing)
    ''' writes "N" and "cli40040DownloadUpload". Failures go to the file log instead of a message
    ''' box, so this method shows nothing on error.
    ''' </summary>
    Public Sub WritePropertyServerConnectionSetting(ByVal strEnableLogFile As String, ByVal strSyncManagerName As String)
        Dim objDs As New DataSet
        Try
            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")

            If dtApplication.Columns("EnableLogFile") IsNot Nothing Then
                ' Both branches apply the same rule; they differ only in whether the column has to
                ' be added first.
                If strEnableLogFile <> "" Then
                    dtApplication.Rows(0)("EnableLogFile") = strEnableLogFile
                Else
                    dtApplication.Rows(0)("EnableLogFile") = "N"
                End If

            Else
                Dim dtColumn As New DataColumn("EnableLogFile", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                If strEnableLogFile <> "" Then
                    dtApplication.Rows(0)("EnableLogFile") = strEnableLogFile
                Else
                    dtApplication.Rows(0)("EnableLogFile") = "N"
                End If
            End If


            If dtApplication.Columns("SyncManagerName") IsNot Nothing Then
                If strSyncManagerName <> "" Then
                    dtApplication.Rows(0)("SyncManagerName") = strSyncManagerName
                Else
                    dtApplication.Rows(0)("SyncManagerName") = "cli40040DownloadUpload"
                End If

            Else
                Dim dtColumn As New DataColumn("SyncManagerName", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                If strSyncManagerName <> "" Then
                    dtApplication.Rows(0)("SyncManagerName") = strSyncManagerName
                Else
                    dtApplication.Rows(0)("SyncManagerName") = "cli40040DownloadUpload"
                End If
            End If

            dtApplication = Nothing

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)


        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog(String.Format("Failed to save the settings EnableLogFile, SyncManagerName. {0}", ex.Message), "WritePropertyServerConnectionSetting", "", "")
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Writes the server address fields into AcServerConnection row 0 and resets AcServerSequenceNo
    ''' on each registration. All of these columns must already exist, since none is created here.
    ''' </summary>
    Public Sub WritePropertyServerRegisterDetail(ByVal strAcServerConnectionName As String, ByVal strAcServerProtocol As String, ByVal strAcServerIPHost As String, ByVal strAcServerPort As String)
        Dim objDs As New DataSet
        Try
            objDs.ReadXml(Instance().DatasetFile)
            ' Despite the variable name, this holds the AcServerConnection table.
            Dim dtApplication As DataTable = objDs.Tables("AcServerConnection")

            dtApplication.Rows(0)("AcServerConnectionName") = strAcServerConnectionName
            dtApplication.Rows(0)("AcServerIPHost") = strAcServerIPHost
            dtApplication.Rows(0)("AcServerPort") = strAcServerPort
            ' Stored as 0 whatever the previous value, so RefreshProperty will load "0" for
            ' AcServerSequenceNo after a re-registration.
            dtApplication.Rows(0)("AcServerSequenceNo") = 0
            dtApplication.Rows(0)("AcServerProtocol") = strAcServerProtocol
            dtApplication = Nothing

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)


        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyServerRegisterDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the client registration into AcApplication row 0 together with this machine's MAC
    ''' address. With IsSkipPort True, the stored port is left untouched and strClientSocketPort is
    ''' ignored.
    ''' </summary>
    Public Sub WritePropertyClientSocketRegistrationDetail(ByVal strAcClientSocketID As String, ByVal strAcClientSocketDescription As String, ByVal strTerminalID As String, ByVal strAcLocationID As String, ByVal strClientSocketPort As String, ByVal Optional IsSkipPort As Boolean = False)
        Dim objDs As New DataSet
        Try
            Dim sMac As String = ""
            Dim networkInterface As System.Net.NetworkInformation.NetworkInterface = Nothing
            ' Takes the first interface, in the order GetAllNetworkInterfaces returns them, whose
            ' physical address text is non-empty; that text is the bare hex digits with no
            ' separators. When no interface qualifies, an empty string is saved.
            For Each networkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                If networkInterface.GetPhysicalAddress.ToString() <> "" Then
                    sMac = networkInterface.GetPhysicalAddress.ToString
                    Exit For
                End If
            Next

            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")
            dtApplication.Rows(0)("AcClientSocketID") = strAcClientSocketID
            dtApplication.Rows(0)("AcClientSocketDescription") = strAcClientSocketDescription
            dtApplication.Rows(0)("TerminalID") = strTerminalID
            If dtApplication.Columns("MACAddress") Is Nothing Then
                Dim dtColumn As New DataColumn("MACAddress", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("MACAddress") = sMac
            Else
                dtApplication.Rows(0)("MACAddress") = sMac
            End If
            If dtApplication.Columns("AcLocationID") Is Nothing Then
                Dim dtColumn As New DataColumn("AcLocationID", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("AcLocationID") = strAcLocationID
            Else
                dtApplication.Rows(0)("AcLocationID") = strAcLocationID
            End If
            If IsSkipPort = False Then
                If dtApplication.Columns("ClientSocketPort") Is Nothing Then
                    Dim dtColumn As New DataColumn("ClientSocketPort", Type.GetType("System.String"))
                    objDs.Tables("AcApplication").Columns.Add(dtColumn)
                    dtApplication.Rows(0)("ClientSocketPort") = strClientSocketPort
                Else
                    dtApplication.Rows(0)("ClientSocketPort") = strClientSocketPort
                End If
            End If


            dtApplication = Nothing

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertySocketRegistrationInformation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Overload that stores only the client socket port, creating the column when the file lacks
    ''' it; no other registration field is written.
    ''' </summary>
    Public Sub WritePropertyClientSocketRegistrationDetail(ByVal strClientSocketPort As String)
        Dim objDs As New DataSet
        Try
            Dim sMac As String = ""
            Dim networkInterface As System.Net.NetworkInformation.NetworkInterface = Nothing
            For Each networkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                If networkInterface.GetPhysicalAddress.ToString() <> "" Then
                    sMac = networkInterface.GetPhysicalAddress.ToString
                    Exit For
                End If
            Next

            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")
            If dtApplication.Columns("ClientSocketPort") Is Nothing Then
                Dim dtColumn As New DataColumn("ClientSocketPort", Type.GetType("System.String"))
                objDs.Tables("AcApplication").Columns.Add(dtColumn)
                dtApplication.Rows(0)("ClientSocketPort") = strClientSocketPort
            Else
                dtApplication.Rows(0)("ClientSocketPort") = strClientSocketPort
            End If

            dtApplication = Nothing

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertySocketRegistrationInformation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites all six POS connection columns, which must already exist. The connection string
    ''' is saved as given; MultipleActiveResultSets is only added when the string is loaded back
    ''' through the POSDatabaseConnectionString property.
    ''' </summary>
    Public Sub WritePropertyPOSConnectionDetail(ByVal strDatabaseInstanceName As String, ByVal strDatabaseName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strIsIntegratedSecurity As String, ByVal strConnectionString As String)
        Dim objDs As New DataSet
        Try
            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")

            dtApplication.Rows(0)("POSDatabaseInstance") = strDatabaseInstanceName
            dtApplication.Rows(0)("POSDatabaseName") = strDatabaseName
            dtApplication.Rows(0)("POSDatabaseUserName") = strUserName
            dtApplication.Rows(0)("POSDatabasePassword") = strPassword
            dtApplication.Rows(0)("POSDatabaseIsIntegratedSecurity") = strIsIntegratedSecurity
            dtApplication.Rows(0)("POSDatabaseConnectionString") = strConnectionString
            dtApplication = Nothing

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyPOSConnectionDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub
    Public Sub WritePropertyPOSSynchronizeDetail(ByVal strFreshDownloadAll As String, ByVal strAutoResync As String, ByVal fSyncInMinute As Double)
        Dim objDs As New DataSet
        Try
            objDs.ReadXml(Instance().DatasetFile)
            Dim dtApplication As DataTable = objDs.Tables("AcApplication")

            dtApplication.Rows(0)("POSDatabaseDownloadAll") = strFreshDownloadAll
            dtApplication.Rows(0)("POSDatabaseAutoSync") = strAutoResync
            dtApplication.Rows(0)("POSDatabaseAutoSyncInMinute") = fSyncInMinute
            dtApplication = Nothing

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "WritePropertyPOSSynchronizeDetail Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            objDs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Creates SmartUpdaterPath as a string column on first use, then stores the path in row 0. No
    ''' property caches it; retrieveSmartUpdaterPath reads it straight from the file.
    ''' </summary>
    Public Sub UpdateSmartUpdaterPath(ByVal strSmartUpdaterPath As String)
        Dim objDS As New DataSet
        Try
            objDS.ReadXml(Instance().DatasetFile)
            If Not objDS.Tables("AcApplication").Columns.Contains("SmartUpdaterPath") Then
                objDS.Tables("AcApplication").Columns.Add("SmartUpdaterPath")
            End If
            objDS.Tables("AcApplication").Rows(0).Item("SmartUpdaterPath") = strSmartUpdaterPath
            objDS.AcceptChanges()
            objDS.WriteXml(Instance().DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objDS.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets all three IsRunScript columns to the same value, "N" by default, creating any that are
    ''' missing. RefreshProperty also treats an absent column as "N".
    ''' </summary>
    Public Sub WritePropertyPOSRunScript(Optional ByVal strIsRunScript As String = "N")
        Dim objDs As New DataSet
        Try
            objDs.ReadXml(Instance().DatasetFile)

            If Not objDs.Tables("AcApplication").Columns.Contains("IsRunScript_2017_1_0006") Then
                objDs.Tables("AcApplication").Columns.Add("IsRunScript_2017_1_0006")
            End If
            objDs.Tables("AcApplication").Rows(0).Item("IsRunScript_2017_1_0006") = strIsRunScript

            If Not objDs.Tables("AcApplication").Columns.Contains("IsRunScript_2018_3_0001") Then
                objDs.Tables("AcApplication").Columns.Add("IsRunScript_2018_3_0001")
            End If
            objDs.Tables("AcApplication").Rows(0).Item("IsRunScript_2018_3_0001") = strIsRunScript

            If Not objDs.Tables("AcApplication").Columns.Contains("IsRunScript_2018_3_0003") Then
                objDs.Tables("AcApplication").Columns.Add("IsRunScript_2018_3_0003")
            End If
            objDs.Tables("AcApplication").Rows(0).Item("IsRunScript_2018_3_0003") = strIsRunScript

            objDs.AcceptChanges()
            objDs.WriteXml(Instance().DatasetFile)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            objDs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Reads SmartUpdaterPath directly from the file on each call. Any failure, including a missing
    ''' file, table or column, yields String.Empty, the same result as an empty cell, so callers
    ''' cannot tell these cases apart.
    ''' </summary>
    Public Function retrieveSmartUpdaterPath() As String
        Dim objDS As New DataSet
        Dim strSmartUpdaterPath As String = String.Empty
        Try
            objDS.ReadXml(Instance().DatasetFile)
            strSmartUpdaterPath = objDS.Tables("AcApplication").Rows(0).Item("SmartUpdaterPath").ToString

        Catch ex As Exception
            Return String.Empty
        Finally
            objDS.Dispose()
        End Try
        Return strSmartUpdaterPath
    End Function

End Class
