' Keeps one shared record of this client socket's own version identity, along with the versions
' last reported by the connected POS, iCenter and DynaMod sides. It also holds shared helpers for
' starting the updater, switching builds, creating tables and running SQL script files. Each
' version getter returns its live value when that value is complete, and otherwise falls back to a
' last-connected backup. The Capture methods fill that backup from the live fields and write it to
' an XML file beside the executable. The file is read lazily, once, on the first fallback or
' capture. The Restore methods copy the backup into the live fields. The script runner reads
' pending rows from a tracking table, executes each matching file in GO-separated batches, and
' records success or failure on that row.
Imports RemObjects.SDK.Server
Imports System.IO
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports SmartIMSClientSocket.SmartIMSClientSocketClass
Imports System.Text
Imports System.Xml

''' <summary>
''' Callers reach the object only through Instance, because the constructor is Protected, so every
''' caller shares one set of live and backup fields.
''' </summary>
Public Class SmartUpdaterInfo

    ''' <summary>
    ''' Created on the first call to Instance and returned unchanged by every later call.
    ''' </summary>
    Shared FInstance As SmartUpdaterInfo

    ''' <summary>
    ''' Set to the executable path in the constructor; RunUpdateScript uses its directory to locate
    ''' script files.
    ''' </summary>
    Private FProgramPath As String

    'Copy from SmartAccLibrary Class
    Private FPOSVersion As String
    ''' <summary>
    ''' The live values are raw and set by callers, and the matching getters may substitute the
    ''' backup instead, so reading a property can differ from what was last assigned.
    ''' </summary>
    Private FPOSSocketCompatibleVersion As String
    Private FiCenterVersion As String
    Private FiCenterSocketCompatibleVersion As String

    ''' <summary>
    ''' These keys form the left side of each Key=Value pair that getProgramCommand joins with
    ''' semicolons.
    ''' </summary>
    Public Const ParamProgramName As String = "ProgramName"
    Public Const ParamProgramVersion As String = "ProgramVersion"
    Public Const ParamProgramBuildNo As String = "ProgramBuild"
    Public Const ParamProgramPreviewNo As String = "ProgramPreview"
    Public Const ParamProgramIsPreviewVersion As String = "ProgramIsPreviewVersion"
    Public Const ParamProgramIsCheckUpdateUsePreviewVersion As String = "ProgramIsCheckUpdateUsePreviewVersion"
    Public Const ParamProgramPath As String = "ProgramPath"
    Public Const ParamCoverYearVersion As String = "CoverYearVersion"

    ''' <summary>
    ''' OpenSmartUpdater tries this fixed location first, before the path stored in
    ''' SmartClientEmbeddedDB or one the user picks.
    ''' </summary>
    Public Const SmartUpdaterPath As String = "C:\SmartAcc\SmartUpdater\SmartUpdater.exe"
    Public Const DEBUG_SmartUpdaterPath As String = "E:\Working Directory\SmartUpdater\SmartUpdater\bin\Debug\SmartUpdater.exe"

    Public Const ProductName As String = "DynaMod Client Socket"
    ''' <summary>
    ''' ClientSocketVersion spells this same version and build in the 'version Build build' form, so
    ''' changing one without the other leaves the two disagreeing.
    ''' </summary>
    Public Const ProductVersion As String = "2026.1"
    Public Const ProductBuild As String = "0006"
    Public Const ProductPreview As String = "0000"
    'This is just indicator check in SmartClientEmbeddedDB what's the latest and the current version compatibility
    Public Const POSCompatibleVersion As String = "2024.2 Build 0000"
    Public Const iCenterCompatibleVersion As String = "2024.2 Build 0000"
    Public Const IsVersion64Bit As Boolean = False
    Public Const IsPreviewVersion As Boolean = False
    ''' <summary>
    ''' Unlike the constants above, this can change at run time;
    ''' ProgramIsCheckUpdateUsePreviewVersion turns it into the Y/N text sent to the updater.
    ''' </summary>
    Property IsCheckUpdateUsePreviewVersion As Boolean = False

    Public Const ClientSocketVersion As String = "2026.1 Build 0006"

    ''' <summary>
    ''' These live DynaMod values must match the complete forms tested by IsCompleteVersion and
    ''' IsCompleteVersionWithHotfix before they are trusted or captured.
    ''' </summary>
    Private FDynaModVersion As String
    Private FDynaModVersionWithHotfix As String
    ''' <summary>
    ''' The backup fields start as empty text, so an empty value here means there has been no
    ''' capture and no file value yet. The times stay at DateTime.MinValue until then, and are saved
    ''' as '0001-01-01 00:00:00'.
    ''' </summary>
    Private FLastConnectPOSVersion As String = ""
    Private FLastConnectPOSSocketCompatibleVersion As String = ""
    Private FLastConnectPOSVersionTime As DateTime

    Private FLastConnectiCenterVersion As String = ""
    Private FLastConnectiCenterSocketCompatibleVersion As String = ""
    Private FLastConnectDynaModVersion As String = ""
    Private FLastConnectDynaModVersionWithHotfix As String = ""
    Private FLastConnectDynaModVersionTime As DateTime

    ' Persisted backup tracking (loaded once from LastConnectVersion.xml).
    Private FBackupFileLoaded As Boolean = False

    ' File name (relative to application directory) used to persist the
    ' last successfully-connected versions on disk. This allows a plain Read
    ' of properties like POSVersion, iCenterVersion and DynaModVersion, when
    ' the underlying value is incomplete, to still resolve to the value that
    ' was last actually seen, even after the application has been restarted.
    Private Const LastConnectVersionFileName As String = "LastConnectVersion.xml"

    ''' <summary>
    ''' Sent as the ProgramName value in getProgramCommand; this fixed text differs from the
    ''' ProductName constant.
    ''' </summary>
    Public ReadOnly Property ProgramName As String
        Get
            Return "DynaModClientSocket"
        End Get
    End Property

    Public ReadOnly Property ProgramVersion As String
        Get
            Return ProductVersion
        End Get
    End Property

    Public ReadOnly Property ProgramBuildNo As String
        Get
            Return ProductBuild
        End Get
    End Property

    Public ReadOnly Property ProgramPreviewNo As String
        Get
            Return ProductPreview
        End Get
    End Property

    ''' <summary>
    ''' Always sends 'N' as the ProgramIsPreviewVersion value to the updater.
    ''' </summary>
    Public ReadOnly Property ProgramIsPreviewVersion As String
        Get
            Return "N"
        End Get
    End Property

    Public ReadOnly Property ProgramIsCheckUpdateUsePreviewVersion As String
        Get
            ' Converts the Boolean to the 'Y'/'N' text that the updater argument string uses.
            If IsCheckUpdateUsePreviewVersion = True Then
                Return "Y"
            Else
                Return "N"
            End If
        End Get
    End Property

    Public Property ProgramPath As String
        Get
            Return FProgramPath
        End Get
        Set(value As String)
            FProgramPath = value
        End Set
    End Property

    ''' <summary>
    ''' If the live value is '2023', the getter returns the backup, for example '2023.3 Build 0001'.
    ''' If the backup is empty, it returns '2023' itself. If the live value is '2024.2 Build 0003',
    ''' it is returned directly without touching the file.
    ''' </summary>
    Public Property POSVersion As String
        Get
            ' Only rely on the backup when the current value is not a complete version.
            ' It is possible that only the major version number is returned if connection fails.
            If IsCompleteVersion(FPOSVersion) = False Then
                EnsureBackupLoaded()
                If String.IsNullOrEmpty(FLastConnectPOSVersion) = False Then
                    Return FLastConnectPOSVersion
                End If
            End If
            Return FPOSVersion
        End Get
        Set(value As String)
            ' Stores the raw value only; the backup changes only through
            ' CaptureLastConnectPOSVersion.
            FPOSVersion = value
        End Set
    End Property

    ''' <summary>
    ''' The test here is emptiness rather than completeness, so any non-empty live text, even a
    ''' partial one, is returned as is.
    ''' </summary>
    Public Property POSSocketCompatibleVersion As String
        Get
            ' Only rely on the backup if the current value is empty, otherwise keep the actual value
            If String.IsNullOrEmpty(FPOSSocketCompatibleVersion) Then
                EnsureBackupLoaded()
                If String.IsNullOrEmpty(FLastConnectPOSSocketCompatibleVersion) = False Then
                    Return FLastConnectPOSSocketCompatibleVersion
                End If
            End If
            Return FPOSSocketCompatibleVersion
        End Get
        Set(value As String)
            FPOSSocketCompatibleVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Same fallback rule as POSVersion: an incomplete or empty iCenter value yields the backup
    ''' when one exists.
    ''' </summary>
    Public Property iCenterVersion As String
        Get
            ' Only rely on the backup when the current value is not a complete version.
            ' It is possible that only the major version number is returned if connection fails.
            If IsCompleteVersion(FiCenterVersion) = False Then
                EnsureBackupLoaded()
                If String.IsNullOrEmpty(FLastConnectiCenterVersion) = False Then
                    Return FLastConnectiCenterVersion
                End If
            End If
            Return FiCenterVersion
        End Get
        Set(value As String)
            FiCenterVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Same fallback rule as POSVersion, applied to the DynaMod version.
    ''' </summary>
    Public Property DynaModVersion As String
        Get
            ' Only rely on the backup when the current value is not a complete version.
            ' It is possible that only the major version number is returned if connection fails.
            If IsCompleteVersion(FDynaModVersion) = False Then
                EnsureBackupLoaded()
                If String.IsNullOrEmpty(FLastConnectDynaModVersion) = False Then
                    Return FLastConnectDynaModVersion
                End If
            End If
            Return FDynaModVersion
        End Get
        Set(value As String)
            FDynaModVersion = value
        End Set
    End Property

    Public Property DynaModVersionWithHotfix As String
        Get
            ' The live value needs the hotfix form. For example, '2024.1 Build 0010' lacks '
            ' Hotfix nnnn', so it yields to a non-empty backup.
            If IsCompleteVersionWithHotfix(FDynaModVersionWithHotfix) = False Then
                EnsureBackupLoaded()
                If String.IsNullOrEmpty(FLastConnectDynaModVersionWithHotfix) = False Then
                    Return FLastConnectDynaModVersionWithHotfix
                End If
            End If
            Return FDynaModVersionWithHotfix
        End Get
        Set(value As String)
            FDynaModVersionWithHotfix = value
        End Set
    End Property

    ''' <summary>
    ''' As with POSSocketCompatibleVersion, the backup is used only when the live text is empty.
    ''' </summary>
    Public Property iCenterSocketCompatibleVersion As String
        Get
            ' Only rely on the backup if the current value is empty, otherwise keep the actual value
            If String.IsNullOrEmpty(FiCenterSocketCompatibleVersion) Then
                EnsureBackupLoaded()
                If String.IsNullOrEmpty(FLastConnectiCenterSocketCompatibleVersion) = False Then
                    Return FLastConnectiCenterSocketCompatibleVersion
                End If
            End If
            Return FiCenterSocketCompatibleVersion
        End Get
        Set(value As String)
            FiCenterSocketCompatibleVersion = value
        End Set
    End Property

    ''' <summary>
    ''' These read-only properties return the backup fields directly and do not call
    ''' EnsureBackupLoaded. Until something triggers the load, they can read empty even when the
    ''' file holds values.
    ''' </summary>
    ReadOnly Property LastConnectPOSVersion As String
        Get
            Return FLastConnectPOSVersion
        End Get
    End Property

    ReadOnly Property LastConnectPOSSocketCompatibleVersion As String
        Get
            Return FLastConnectPOSSocketCompatibleVersion
        End Get
    End Property

    ''' <summary>
    ''' DateTime.MinValue until a POS capture happens or the file supplies a parseable time.
    ''' </summary>
    ReadOnly Property LastConnectPOSVersionTime As DateTime
        Get
            Return FLastConnectPOSVersionTime
        End Get
    End Property

    ReadOnly Property LastConnectiCenterVersion As String
        Get
            Return FLastConnectiCenterVersion
        End Get
    End Property

    ReadOnly Property LastConnectiCenterSocketCompatibleVersion As String
        Get
            Return FLastConnectiCenterSocketCompatibleVersion
        End Get
    End Property

    ReadOnly Property LastConnectDynaModVersion As String
        Get
            Return FLastConnectDynaModVersion
        End Get
    End Property

    ReadOnly Property LastConnectDynaModVersionWithHotfix As String
        Get
            Return FLastConnectDynaModVersionWithHotfix
        End Get
    End Property

    ReadOnly Property LastConnectDynaModVersionTime As DateTime
        Get
            Return FLastConnectDynaModVersionTime
        End Get
    End Property

    ' Notes:
    ' Capture the last successfully-connected POS version so that a later plain
    ' Read via POSVersion can return the last known value even after the
    ' connection has been lost or the application has been restarted.
    ' - The captured value is a complete version only (e.g. '2023.3 Build 0001').
    ' - The captured value is also persisted to the LastConnectVersion.xml
    '   file so it survives application restart.
    ' - It intentionally ignores incomplete version values such as
    '   '2023' or empty strings.
    Public Sub CaptureLastConnectPOSVersion()
        ' Any exception is swallowed, so a capture never breaks the caller's connection handling.
        Try
            ' An incomplete value such as '2023' or an empty one captures nothing, and leaves both
            ' the backup and the file untouched.
            If IsCompleteVersion(FPOSVersion) = True Then
                ' The file must be loaded before the fields are overwritten. Otherwise a later
                ' lazy load would replace the fresh capture with older file values, and the first
                ' comparison would run against empty text.
                EnsureBackupLoaded()
                ' Worked out before the overwrite below. It only decides whether to log, so an
                ' unchanged version is still saved again and gets a new time.
                Dim Changed As Boolean = Not String.Equals(FLastConnectPOSVersion, FPOSVersion) OrElse Not String.Equals(FLastConnectPOSSocketCompatibleVersion, FPOSSocketCompatibleVersion)

                FLastConnectPOSVersion = FPOSVersion
                FLastConnectPOSSocketCompatibleVersion = FPOSSocketCompatibleVersion
                FLastConnectPOSVersionTime = DateTime.Now

                ' The whole record, including the DynaMod and iCenter backup fields held in
                ' memory, is rewritten, because the file has a single row.
                SaveLastConnectVersionToFile()

                If Changed = True Then
                    SmartFileLogger.Instance.WriteToLog("Captured last connected POS version: '" & FLastConnectPOSVersion & _
                                                        "' (compatible socket version: '" & FLastConnectPOSSocketCompatibleVersion & _
                                                        "'). Persisted to '" & LastConnectVersionFile & "'.", "VersionBackup", "", "")
                End If
            End If
        Catch ex As Exception
            ' Ignore errors, this is a backup/restore feature
        End Try
    End Sub

    ' Notes:
    ' Restore the POS version properties (POSVersion, POSSocketCompatibleVersion)
    ' with the last successfully-connected values captured by
    ' CaptureLastConnectPOSVersion().
    ' Returns True when the backup value was restored, False when there is no
    ' backup available (in which case the original value is preserved).
    Public Function RestoreLastConnectPOSVersion() As Boolean
        ' Loads the file first, so a restore right after a restart can use values from the
        ' previous run.
        Try
            EnsureBackupLoaded()
            ' Only the POS version is tested; the compatible version is copied even when it is
            ' empty.
            If String.IsNullOrEmpty(FLastConnectPOSVersion) = False Then
                ' Goes through the property setters, so the restored text becomes the live value
                ' that later getters return directly.
                POSVersion = FLastConnectPOSVersion
                POSSocketCompatibleVersion = FLastConnectPOSSocketCompatibleVersion
                ' The log text names a lost connection whatever the caller's reason for restoring.
                SmartFileLogger.Instance.WriteToLog("POS connection lost or returned no version. Restored last connected POS version: '" & FLastConnectPOSVersion & _
                                                    "' (captured at " & FLastConnectPOSVersionTime.ToString("yyyy-MM-dd HH:mm:ss") & ").", "VersionBackup", "", "")
                Return True
            End If
        Catch ex As Exception
            ' Ignore errors, this is a backup/restore feature
        End Try
        ' Reached when there is no POS backup or when an exception was swallowed; the live fields
        ' are then unchanged.
        Return False
    End Function

    ' Notes:
    ' Capture the last successfully-connected DynaMod versions so that a
    ' later plain Read via DynaModVersion / DynaModVersionWithHotfix can
    ' return the last known values even after the connection has been lost
    ' or the application has been restarted.
    ' - Also captures iCenterVersion and iCenterSocketCompatibleVersion to
    '   keep the whole version picture consistent.
    ' - An incomplete DynaModVersion (for example '2023') is ignored, so the
    '   captured value is always a full version such as '2024.1 Build 0010'.
    ' - The captured value is also persisted to the LastConnectVersion.xml
    '   file so it survives application restart.
    Public Sub CaptureLastConnectDynaModVersion()
        Try
            ' Both DynaMod values must be complete. For example, '2024.1 Build 0010' together with
            ' '2024.1 Build 0010 Hotfix 0002' qualifies. If the hotfix field holds only '2024.1
            ' Build 0010', nothing is captured. The iCenter values are copied in whatever form
            ' they have.
            If IsCompleteVersion(FDynaModVersion) = True AndAlso IsCompleteVersionWithHotfix(FDynaModVersionWithHotfix) = True Then
                EnsureBackupLoaded()
                ' Covers all four fields being copied, so a change in the iCenter values alone is
                ' also logged.
                Dim Changed As Boolean = Not String.Equals(FLastConnectDynaModVersion, FDynaModVersion) OrElse _
                                         Not String.Equals(FLastConnectDynaModVersionWithHotfix, FDynaModVersionWithHotfix) OrElse _
                                         Not String.Equals(FLastConnectiCenterVersion, FiCenterVersion) OrElse _
                                         Not String.Equals(FLastConnectiCenterSocketCompatibleVersion, FiCenterSocketCompatibleVersion)

                FLastConnectiCenterVersion = FiCenterVersion
                FLastConnectiCenterSocketCompatibleVersion = FiCenterSocketCompatibleVersion
                FLastConnectDynaModVersion = FDynaModVersion
                FLastConnectDynaModVersionWithHotfix = FDynaModVersionWithHotfix
                FLastConnectDynaModVersionTime = DateTime.Now

                ' Rewrites the POS backup fields too, from memory, alongside the new DynaMod
                ' values.
                SaveLastConnectVersionToFile()

                If Changed = True Then
                    SmartFileLogger.Instance.WriteToLog("Captured last connected DynaMod version: '" & FLastConnectDynaModVersion & _
                                                        "' (with hotfix: '" & FLastConnectDynaModVersionWithHotfix & _
                                                        "', compatible socket version: '" & FLastConnectiCenterSocketCompatibleVersion & _
                                                        "'). Persisted to '" & LastConnectVersionFile & "'.", "VersionBackup", "", "")
                End If
            End If
        Catch ex As Exception
            ' Ignore errors, this is a backup/restore feature
        End Try
    End Sub

    ' Notes:
    ' Restore the iCenter / DynaMod version properties with the last
    ' successfully-connected values captured by
    ' CaptureLastConnectDynaModVersion().
    ' The iCenter version and its socket compatibility version are restored
    ' first, followed by the DynaMod versions.
    ' Returns True when the backup value was restored, False when there is no
    ' backup available (in which case the original values are preserved).
    Public Function RestoreLastConnectDynaModVersion() As Boolean
        Try
            EnsureBackupLoaded()
            ' Only the DynaMod backup is tested; the iCenter backup values are applied even when
            ' empty.
            If String.IsNullOrEmpty(FLastConnectDynaModVersion) = False Then
                iCenterVersion = FLastConnectiCenterVersion
                iCenterSocketCompatibleVersion = FLastConnectiCenterSocketCompatibleVersion
                ' Setting the live DynaMod fields to complete backup values means the getters stop
                ' falling back until a caller assigns new values.
                DynaModVersion = FLastConnectDynaModVersion
                DynaModVersionWithHotfix = FLastConnectDynaModVersionWithHotfix

                SmartFileLogger.Instance.WriteToLog("DynaMod connection lost or returned no version. Restored last connected DynaMod version: '" & FLastConnectDynaModVersion & _
                                                    "' (with hotfix: '" & FLastConnectDynaModVersionWithHotfix & _
                                                    "', captured at " & FLastConnectDynaModVersionTime.ToString("yyyy-MM-dd HH:mm:ss") & ").", "VersionBackup", "", "")
                Return True
            End If
        Catch ex As Exception
            ' Ignore errors, this is a backup/restore feature
        End Try
        Return False
    End Function

    ' Returns the full path to the LastConnectVersion.xml backup file located
    ' under the same directory as the client socket executable.
    ReadOnly Property LastConnectVersionFile As String
        Get
            ' Built from the application's directory, so the backup file follows the executable
            ' wherever it is installed.
            Return String.Format("{0}\{1}", My.Application.Info.DirectoryPath, LastConnectVersionFileName)
        End Get
    End Property

    ' A complete version is defined as having both major and minor parts like
    ' '2023.1 Build 0010'. Incomplete versions such as '2023' are rejected.
    Private Shared Function IsCompleteVersion(ByVal Value As String) As Boolean
        ' Empty or Nothing is never complete, which makes every getter fall back for unset fields.
        If String.IsNullOrEmpty(Value) = True Then Return False
        ' After trimming, the text must be digits.digits, one space, 'Build', one space, digits,
        ' and nothing more. '2023.1 Build 0010' passes. '2023' fails. '2023.1 Build 0010 Hotfix
        ' 0005' fails because of the anchored end.
        Return Regex.IsMatch(Value.Trim(), "^\d+\.\d+ Build \d+$")
    End Function

    ' A complete version with hotfix is defined as '2023.1 Build 0010 Hotfix 0005'.
    Private Shared Function IsCompleteVersionWithHotfix(ByVal Value As String) As Boolean
        If String.IsNullOrEmpty(Value) = True Then Return False
        ' The same pattern with ' Hotfix digits' required at the end, so a value without a hotfix
        ' never passes.
        Return Regex.IsMatch(Value.Trim(), "^\d+\.\d+ Build \d+ Hotfix \d+$")
    End Function

    ' Load the LastConnectVersion.xml backup file once into the in-memory
    ' backup fields so that plain Read property accesses can fall back to the
    ' last successfully captured version even after closing and reopening
    ' the application.
    Private Sub EnsureBackupLoaded()
        ' The file is read at most once per run; later edits to the file on disk are not picked
        ' up.
        If FBackupFileLoaded = True Then Return
        ' The flag is set before the load, so a missing or unreadable file is not retried on every
        ' property read.
        FBackupFileLoaded = True
        LoadLastConnectVersionFromFile()
    End Sub

    ' Load the last connected version backup from LastConnectVersion.xml
    ' located under the application directory.
    Private Sub LoadLastConnectVersionFromFile()
        Dim FileName As String
        Try
            FileName = LastConnectVersionFile
            ' With no file, the backup fields keep their empty text and MinValue times.
            If File.Exists(FileName) = False Then Return

            Dim Ds As New DataSet()
            Try
                ' ReadXml infers the schema from the file, so the table and column names come from
                ' the element names that SaveLastConnectVersionToFile wrote.
                Ds.ReadXml(FileName)
                ' Only the first row is used; a file without that table or row changes nothing.
                If Ds.Tables.Contains("LastConnectVersion") AndAlso Ds.Tables("LastConnectVersion").Rows.Count > 0 Then
                    Dim Dt As DataTable = Ds.Tables("LastConnectVersion")
                    Dim Dr As DataRow = Dt.Rows(0)

                    ' Each column is checked on its own, so a file missing some columns still
                    ' restores the ones it has.
                    If Dt.Columns.Contains("POSVersion") Then
                        FLastConnectPOSVersion = Dr("POSVersion").ToString()
                    End If
                    If Dt.Columns.Contains("POSSocketCompatibleVersion") Then
                        FLastConnectPOSSocketCompatibleVersion = Dr("POSSocketCompatibleVersion").ToString()
                    End If
                    If Dt.Columns.Contains("POSVersionTime") Then
                        ' DateTime.TryParse parses with the current culture; if the text does not
                        ' parse, the time becomes DateTime.MinValue and no exception is raised.
                        DateTime.TryParse(Dr("POSVersionTime").ToString(), FLastConnectPOSVersionTime)
                    End If

                    If Dt.Columns.Contains("iCenterVersion") Then
                        FLastConnectiCenterVersion = Dr("iCenterVersion").ToString()
                    End If
                    If Dt.Columns.Contains("iCenterSocketCompatibleVersion") Then
                        FLastConnectiCenterSocketCompatibleVersion = Dr("iCenterSocketCompatibleVersion").ToString()
                    End If
                    If Dt.Columns.Contains("DynaModVersion") Then
                        FLastConnectDynaModVersion = Dr("DynaModVersion").ToString()
                    End If
                    If Dt.Columns.Contains("DynaModVersionWithHotfix") Then
                        FLastConnectDynaModVersionWithHotfix = Dr("DynaModVersionWithHotfix").ToString()
                    End If
                    If Dt.Columns.Contains("DynaModVersionTime") Then
                        DateTime.TryParse(Dr("DynaModVersionTime").ToString(), FLastConnectDynaModVersionTime)
                    End If

                    ' Logged only when a row was actually read, not when the file is absent or
                    ' empty.
                    SmartFileLogger.Instance.WriteToLog("Loaded last connected versions from '" & FileName & "'. POS: '" & _
                                                        FLastConnectPOSVersion & "', DynaMod: '" & FLastConnectDynaModVersion & _
                                                        "' (with hotfix: '" & FLastConnectDynaModVersionWithHotfix & "').", "VersionBackup", "", "")
                End If
            Finally
                ' Disposed in Finally, so the DataSet is released even when ReadXml throws.
                Ds.Dispose()
            End Try
        Catch ex As Exception
            ' Ignore errors, this is a backup/restore feature
            Try
                ' The log call sits in its own Try, so even a logging failure cannot escape from
                ' the loader.
                SmartFileLogger.Instance.WriteToLog("Failed to load last connected version file. " & ex.Message, "VersionBackup", "", "")
            Catch
            End Try
        End Try
    End Sub

    ' Persist the last successfully-connected POS and DynaMod versions to the
    ' LastConnectVersion.xml backup file located under the application directory.
    Private Sub SaveLastConnectVersionToFile()
        Try
            ' The DataSet name becomes the XML root element, and each table row becomes a
            ' LastConnectVersion element, which is the name the loader looks for.
            Dim Ds As New DataSet("SmartIMSClientSocket")
            Try
                Dim Dt As New DataTable("LastConnectVersion")
                ' Every column, the times included, is stored as text.
                Dt.Columns.Add("POSVersion", GetType(String))
                Dt.Columns.Add("POSSocketCompatibleVersion", GetType(String))
                Dt.Columns.Add("POSVersionTime", GetType(String))
                Dt.Columns.Add("iCenterVersion", GetType(String))
                Dt.Columns.Add("iCenterSocketCompatibleVersion", GetType(String))
                Dt.Columns.Add("DynaModVersion", GetType(String))
                Dt.Columns.Add("DynaModVersionWithHotfix", GetType(String))
                Dt.Columns.Add("DynaModVersionTime", GetType(String))

                Dim Dr As DataRow = Dt.NewRow()
                Dr("POSVersion") = FLastConnectPOSVersion
                Dr("POSSocketCompatibleVersion") = FLastConnectPOSSocketCompatibleVersion
                ' The fixed 'yyyy-MM-dd HH:mm:ss' pattern is read back by DateTime.TryParse in
                ' LoadLastConnectVersionFromFile.
                Dr("POSVersionTime") = FLastConnectPOSVersionTime.ToString("yyyy-MM-dd HH:mm:ss")
                Dr("iCenterVersion") = FLastConnectiCenterVersion
                Dr("iCenterSocketCompatibleVersion") = FLastConnectiCenterSocketCompatibleVersion
                Dr("DynaModVersion") = FLastConnectDynaModVersion
                Dr("DynaModVersionWithHotfix") = FLastConnectDynaModVersionWithHotfix
                Dr("DynaModVersionTime") = FLastConnectDynaModVersionTime.ToString("yyyy-MM-dd HH:mm:ss")
                ' Exactly one row is written, matching the loader that reads only row 0.
                Dt.Rows.Add(Dr)

                Ds.Tables.Add(Dt)
                ' Overwrites any existing file with the current in-memory backup.
                Ds.WriteXml(LastConnectVersionFile)
            Finally
                Ds.Dispose()
            End Try
        Catch ex As Exception
            ' Ignore errors, this is a backup/restore feature
            Try
                ' Save failures are logged and swallowed, so the Capture methods keep their
                ' in-memory backup even if the disk write fails.
                SmartFileLogger.Instance.WriteToLog("Failed to save last connected version file. " & ex.Message, "VersionBackup", "", "")
            Catch
            End Try
        End Try
    End Sub

    Protected Sub New()
        ' Application.ExecutablePath is the full path of the running executable; RunUpdateScript
        ' later takes its directory.
        Me.ProgramPath = Application.ExecutablePath
    End Sub

    Public Shared Function Instance() As SmartUpdaterInfo

        ' Created without locking on the first call and reused afterwards.
        If FInstance Is Nothing Then
            FInstance = New SmartUpdaterInfo
        End If

        ' Assigning to the function name sets the return value.
        Instance = FInstance
    End Function

    Public Function getProgramCommand() As String
        ' Produces, for example,
        ' 'ProgramName=DynaModClientSocket;ProgramVersion=2026.1;ProgramBuild=0006;ProgramPath=…;CoverYearVersion=9999;ProgramIsCheckUpdateUsePreviewVersion=N;ProgramIsPreviewVersion=N;ProgramPreview=0000'.
        ' The values are joined as is, without quoting or escaping.
        Return ParamProgramName & "=" & ProgramName & ";" & ParamProgramVersion & "=" & ProgramVersion & ";" & ParamProgramBuildNo & "=" & ProgramBuildNo & _
               ";" & ParamProgramPath & "=" & ProgramPath & ";" & ParamCoverYearVersion & "=9999" & ";" & _
               ParamProgramIsCheckUpdateUsePreviewVersion & "=" & ProgramIsCheckUpdateUsePreviewVersion & ";" & ParamProgramIsPreviewVersion & "=" & ProgramIsPreviewVersion & ";" & ParamProgramPreviewNo & "=" & ProgramPreviewNo
    End Function

    Public Shared Sub KillSmartUpdater()
        Dim Processes() As Process
        Dim ProcessInstance As Process

        ' GetProcessesByName takes the name without '.exe' and returns every matching process,
        ' possibly none.
        Processes = Process.GetProcessesByName("SmartUpdater")
        ProcessInstance = New Process

        For Each P As Process In Processes
            P.Kill()
            ' Waiting for each process to exit makes sure it is gone before the caller continues,
            ' for example before OpenSmartUpdater starts a new instance.
            P.WaitForExit()
        Next
    End Sub
    Public Shared Sub Kill_EKAG20NT()
        Dim Processes() As Process
        Dim ProcessInstance As Process

        ' Same kill-and-wait pattern as KillSmartUpdater, applied to processes with this name.
        Processes = Process.GetProcessesByName("Ekag20nt")
        ProcessInstance = New Process

        For Each P As Process In Processes
            P.Kill()
            P.WaitForExit()
        Next
    End Sub

    Shared Sub OpenSmartUpdater()
        ' Any running updater is stopped first, so only the newly started instance receives the
        ' argument string.
        KillSmartUpdater()
        Try
            ' Process.Start throws when the file cannot be started, which moves the search on to
            ' the path stored in SmartClientEmbeddedDB.
            Process.Start(SmartUpdaterPath, Instance.getProgramCommand)
        Catch ex As Exception
            Try
                ' An empty stored path sends the user straight to the file picker.
                If SmartClientEmbeddedDB.Instance.retrieveSmartUpdaterPath.ToString = String.Empty Then
                    UpdateSmartUpdaterPath()
                Else
                    Process.Start(SmartClientEmbeddedDB.Instance.retrieveSmartUpdaterPath, Instance.getProgramCommand)
                End If
            Catch exresult As Exception
                Try
                    ' The picker is also the last resort when starting the stored path throws.
                    UpdateSmartUpdaterPath()
                Catch returnbackresult As Exception
                    ' Only an exception thrown while picking or starting from the dialog is shown
                    ' to the user.
                    MessageBox.Show(returnbackresult.Message, "SmartUpdater.exe Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Try
        End Try
    End Sub

    Private Shared Sub UpdateSmartUpdaterPath()
        Using FileOptionDialog As New OpenFileDialog
            With FileOptionDialog
                .CheckFileExists = True
                .CheckPathExists = True
                .Multiselect = False
                .Filter = "exe (*.exe)|*.exe"
                .Title = "Select Smart Updater"

                If .ShowDialog = DialogResult.OK Then
                    ' The chosen file name must equal 'SmartUpdater.exe' exactly, including case;
                    ' any other file is rejected with a message and nothing is stored.
                    If .SafeFileName = "SmartUpdater.exe" Then
                        ' The path is stored before the start, so the next OpenSmartUpdater call
                        ' can use it even if this start fails.
                        SmartClientEmbeddedDB.Instance.UpdateSmartUpdaterPath(.FileName)
                        Process.Start(.FileName, Instance.getProgramCommand)
                    Else
                        MessageBox.Show("Please select Smart Updater program only.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End With
        End Using
    End Sub

    ''' <summary>
    ''' The IF not exists guard on sysobjects lets this run any number of times without an error
    ''' once the table exists.
    ''' </summary>
    Public Shared Sub CreateSmartUpdaterTableToDB()
        Dim ErrMsg As SmartAccErrMsgList
        Dim strsql As StringBuilder
        Dim SMC As SmartCommand

        ErrMsg = New SmartAccErrMsgList
        Try
            strsql = New StringBuilder

            strsql.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcSmartUpdater]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strsql.AppendLine("BEGIN")
            strsql.AppendLine("CREATE TABLE [dbo].[AcSmartUpdater](")
            strsql.AppendLine("[ProductName] [nvarchar](50) NOT NULL, ")
            strsql.AppendLine("[ProductVersion] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("[ProductBuild] [nvarchar](10) NOT NULL, ")
            ' These defaults (ScriptSeq 1, IsScriptRun 'N', ScriptRunCount 0, IsScriptRunHasError
            ' 'N') mean a newly inserted row is picked up by RunUpdateScript.
            strsql.AppendLine("[ScriptSeq] [int] NOT NULL DEFAULT ((1)), ")
            strsql.AppendLine("[ScriptFileName] [nvarchar](50) NOT NULL, ")
            strsql.AppendLine("[IsScriptRun] [nvarchar](1) NOT NULL DEFAULT (N'N'), ")
            strsql.AppendLine("[ScriptRunCount] [int] NOT NULL DEFAULT ((0)), ")
            strsql.AppendLine("[IsScriptRunHasError] [nvarchar](1) NOT NULL DEFAULT (N'N'), ")
            strsql.AppendLine("[ScriptRunDate] [datetime] NULL, ")
            strsql.AppendLine("[ErrorLog] [nvarchar](4000) NULL, ")
            ' The key is product, version, build and sequence, so each script row is unique within
            ' one product build.
            strsql.AppendLine("CONSTRAINT [PK_AcSmartUpdater] PRIMARY KEY CLUSTERED")
            strsql.AppendLine("(")
            strsql.AppendLine("[ProductName] ASC, ")
            strsql.AppendLine("[ProductVersion] ASC, ")
            strsql.AppendLine("[ProductBuild] ASC, ")
            strsql.AppendLine("[ScriptSeq] ASC")
            strsql.AppendLine(")")
            strsql.AppendLine(") ON [PRIMARY]")
            strsql.AppendLine("END")

            SMC = New SmartCommand(strsql.ToString)
            ' Problems that ExecuteNonQueryCommand reports through ErrMsg are not shown here; only
            ' a thrown exception reaches the message box.
            SMC.ExecuteNonQueryCommand(ErrMsg)

        Catch ex As Exception
            MessageBox.Show("Failed to execute CreateSmartUpdaterTableToDB." & vbCrLf & vbCrLf & ex.ToString, "Error on CreateSmartUpdaterTableToDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub RegisterScript()
    End Sub

    Public Shared Sub RunUpdateScript()
        Dim ErrMsg As SmartAccErrMsgList
        Dim SMC As SmartCommand
        Dim DT As DataTable
        Dim FilePath As String
        Dim AllScripts As String()
        Dim AllErrorMsgList As SmartAccErrMsgList
        Dim Reg As Regex

        ErrMsg = New SmartAccErrMsgList
        Try
            'Only read those not yet update and those new update only, which mean if failed to run before, not going to run again.
            SMC = New SmartCommand("Select ProductName, ProductVersion, ProductBuild, ScriptSeq, ScriptFileName From AcSmartUpdater Where IsScriptRun = 'N' and ScriptRunCount <=3 ORDER BY ScriptSeq")
            DT = SMC.ExecuteDataTable(ErrMsg)
            For Each DR As DataRow In DT.Rows
                ' Each script file is expected in the executable's directory. When the file is
                ' missing, the row is skipped without changing its count, so it is tried again on
                ' the next call.
                FilePath = Path.GetDirectoryName(Instance.ProgramPath) & "\" & DR("ScriptFileName").ToString
                If File.Exists(FilePath) = True Then
                    ' GO is a batch separator for client tools and is not T-SQL. The file is
                    ' therefore split at every line that holds only 'GO' in any case, and the
                    ' separator text itself is dropped.
                    Reg = New Regex("^GO[ \t]*\r?$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                    ' The pieces are executed as they are, including blank text such as anything
                    ' after a final GO line.
                    AllScripts = Reg.Split(File.ReadAllText(FilePath))
                    AllErrorMsgList = New SmartAccErrMsgList
                    For Each strsql As String In AllScripts
                        ' One SmartCommand is reused for every batch and for the status update,
                        ' with only its SQL replaced.
                        SMC.SQL = strsql
                        Try
                            ' Errors that ExecuteNonQueryCommand adds to the list do not stop the
                            ' loop; only a thrown exception ends it early.
                            SMC.ExecuteNonQueryCommand(AllErrorMsgList)
                        Catch ex As Exception
                            AllErrorMsgList.Add(ex.ToString)
                            Exit For
                        End Try
                    Next

                    ' Any recorded error from any batch sends the row down the failure branch.
                    ' Batches that already succeeded are not undone.
                    If AllErrorMsgList.Count = 0 Then
                        'Successfully run the script, update the script is run & run history
                        SMC.SQL = "UPDATE AcSmartUpdater SET IsScriptRun = @IsScriptRun#s, ScriptRunCount = ScriptRunCount + 1, IsScriptRunHasError = @IsScriptRunHasError#s, ScriptRunDate=GetDate() WHERE ProductName = @ProductName#s AND ProductVersion = @ProductVersion#s AND ProductBuild = @ProductBuild#s AND ScriptSeq = @ScriptSeq#s "
                        SMC.SetParameter("IsScriptRun", "Y")
                        SMC.SetParameter("IsScriptRunHasError", "N")
                        SMC.SetParameter("ProductName", DR("ProductName").ToString)
                        SMC.SetParameter("ProductVersion", DR("ProductVersion").ToString)
                        SMC.SetParameter("ProductBuild", DR("ProductBuild").ToString)
                        SMC.SetParameter("ScriptSeq", DR("ScriptSeq").ToString)
                        ' Errors from this status update are added to the same list but are not
                        ' checked afterwards.
                        SMC.ExecuteNonQueryCommand(AllErrorMsgList)
                    Else
                        'update only the script run history to database
                        SMC.SQL = "UPDATE AcSmartUpdater SET ScriptRunCount = ScriptRunCount + 1, IsScriptRunHasError = @IsScriptRunHasError#s, ErrorLog = @ErrorLog#s, ScriptRunDate=GetDate() WHERE ProductName = @ProductName#s AND ProductVersion = @ProductVersion#s AND ProductBuild = @ProductBuild#s AND ScriptSeq = @ScriptSeq#s "
                        SMC.SetParameter("IsScriptRunHasError", "Y")
                        ' The collected error text goes into ErrorLog, which the table defines as
                        ' nvarchar(4000).
                        SMC.SetParameter("ErrorLog", AllErrorMsgList.Text)
                        SMC.SetParameter("ProductName", DR("ProductName").ToString)
                        SMC.SetParameter("ProductVersion", DR("ProductVersion").ToString)
                        SMC.SetParameter("ProductBuild", DR("ProductBuild").ToString)
                        SMC.SetParameter("ScriptSeq", DR("ScriptSeq").ToString)
                        SMC.ExecuteNonQueryCommand(AllErrorMsgList)
                    End If
                End If
            Next

        Catch ex As Exception
            ' An exception here stops the processing of any remaining rows, and it is shown with
            ' any collected text.
            ErrMsg.Add(ex.ToString)
            MessageBox.Show(ErrMsg.Text, "Failed to execute RunUpdateScript", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Function RunUpdateScriptForPOS() As Boolean

        ' Returns False when the embedded flag reads 'Y'.
        If SmartClientEmbeddedDB.Instance.IsRunScript_2018_3_0003 = "Y" Then
            Return False
        End If

    End Function

    Public Shared Sub DoSwitch_x86_x64()

        Dim Processes() As Process
        Dim ProcessInstance As Process
        Dim zipFileName As String = String.Empty
        Dim existingApplicationDirectory As String = String.Empty
        Dim existingApplicationFile As String = String.Empty
        Dim existingBuildString As String = String.Empty
        Dim changeBuildString As String = String.Empty

        ' Any running switcher is killed and waited on, so the new one starts alone.
        Processes = Process.GetProcessesByName("SmartSwitcherX")
        ProcessInstance = New Process

        For Each P As Process In Processes
            P.Kill()
            P.WaitForExit()
        Next

        zipFileName = String.Empty
        existingApplicationDirectory = String.Empty
        existingApplicationFile = String.Empty
        existingBuildString = String.Empty
        changeBuildString = String.Empty

        existingApplicationDirectory = Application.StartupPath
        existingApplicationFile = Application.ExecutablePath
        ' The direction is fixed in code as x86 to x64, with x64.zip taken from the startup
        ' folder.
        existingBuildString = "x86"
        changeBuildString = "x64"
        zipFileName = String.Format("{0}\x64.zip", Application.StartupPath)
        ' Builds, for example,
        ' 'TargetZipFullFileName=<startup>\x64.zip;TargetDeployToDirectory=<startup>;TargetProgramFullFileName=<exe>;TargetChangeFrom=x86;TargetChangeTo=x64'.
        Dim parameter As String = String.Format("{0}={1};{2}={3};{4}={5};{6}={7};{8}={9}", "TargetZipFullFileName", zipFileName, "TargetDeployToDirectory", existingApplicationDirectory, "TargetProgramFullFileName", existingApplicationFile, "TargetChangeFrom", existingBuildString, "TargetChangeTo", changeBuildString)

        Try
            ' The switcher must sit in a SmartSwitcherX subfolder of the startup folder. A start
            ' failure shows only an information message.
            Process.Start(String.Format("{0}\SmartSwitcherX\SmartSwitcherX.exe", Application.StartupPath), parameter)
        Catch ex As Exception
            MessageBox.Show("Failed to start Smart Switcher Program. (SmartSwitcherX.exe)", "Smart Switcher", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike CreateSmartUpdaterTableToDB, this uses SmartSQLClientCommand. It creates a master
    ''' table and a detail table, each behind its own IF not exists guard, so the statements can be
    ''' run again safely.
    ''' </summary>
    Public Shared Sub CreateClientSocketPOSUpdateToPOSDB()
        Dim ErrMsg As SmartAccErrMsgList
        Dim strsql As StringBuilder
        Dim SMC As SmartSQLClientCommand

        ErrMsg = New SmartAccErrMsgList
        Try
            strsql = New StringBuilder

            strsql.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketPOSUpdateM]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strsql.AppendLine("BEGIN")
            strsql.AppendLine("CREATE TABLE [dbo].[AcClientSocketPOSUpdateM]( ")
            strsql.AppendLine("  [AcClientSocketPOSUpdateMID] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("  [AcClientSocketPOSUpdateMDesc] [nvarchar](100) NOT NULL, ")
            strsql.AppendLine("  [AcCompanyID] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("  [DocumentDate] [datetime] NOT NULL, ")
            strsql.AppendLine("  [IsActive] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [FTPPathTouchPOS] [nvarchar](500) NOT NULL, ")
            strsql.AppendLine("  [FTPPathTouchFNB] [nvarchar](500) NOT NULL, ")
            strsql.AppendLine("  [FTPPathClientSocket] [nvarchar](500) NOT NULL, ")
            strsql.AppendLine("  [CreateBy] [nvarchar](20) NULL, ")
            strsql.AppendLine("  [CreateDate] [datetime] NULL, ")
            strsql.AppendLine("  [EditBy] [nvarchar](20) NULL, ")
            strsql.AppendLine("  [EditDate] [datetime] NULL, ")
            strsql.AppendLine("  [Stamp] [int] NOT NULL, ")
            strsql.AppendLine("  [FTPPathClientSocketX64] [nvarchar](500) NOT NULL, ")
            strsql.AppendLine(" CONSTRAINT [PK_AcClientSocketPOSUpdateM] PRIMARY KEY CLUSTERED  ")
            strsql.AppendLine("( ")
            strsql.AppendLine("  [AcClientSocketPOSUpdateMID] ASC ")
            strsql.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ")
            strsql.AppendLine(") ON [PRIMARY] ")
            strsql.AppendLine("END")

            SMC = New SmartSQLClientCommand(strsql.ToString)
            ' The master table is created first. Its errors go to ErrMsg and do not stop the
            ' detail step.
            SMC.ExecuteNonQueryCommand(ErrMsg)

            ' Setting Length to 0 empties the builder, so the detail script does not carry the
            ' master text.
            strsql.Length = 0

            strsql.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketPOSUpdateD]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strsql.AppendLine("BEGIN")
            strsql.AppendLine("CREATE TABLE [dbo].[AcClientSocketPOSUpdateD]( ")
            strsql.AppendLine("  [AcClientSocketPOSUpdateDID] [nvarchar](40) NOT NULL, ")
            strsql.AppendLine("  [AcClientSocketPOSUpdateMID] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("  [ItemNo] [int] NOT NULL, ")
            strsql.AppendLine("  [ItemDisplaySeq] [numeric](18, 2) NOT NULL, ")
            strsql.AppendLine("  [AcClientSocketID] [nvarchar](40) NOT NULL, ")
            strsql.AppendLine("  [AcCompanyID] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("  [AcLocationID] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("  [TerminalID] [nvarchar](20) NOT NULL, ")
            strsql.AppendLine("  [ProcessStage] [nvarchar](20) NULL, ")
            strsql.AppendLine("  [ProcessLog] [nvarchar](max) NULL, ")
            ' Each update stage in a detail row has its own Y/N ready and complete flags, and most
            ' stages also have start and end times and a log column.
            strsql.AppendLine("  [IsRequestUpdate] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsUpdateProcessInitiated] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsReadyForUploadProductInfoBefore] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [ProductName] [nvarchar](20) NULL, ")
            strsql.AppendLine("  [ProductVersionBefore] [nvarchar](40) NULL, ")
            strsql.AppendLine("  [ProductUpgradeDateBefore] [datetime] NULL, ")
            strsql.AppendLine("  [ClientSocketVersionBefore] [nvarchar](40) NULL, ")
            strsql.AppendLine("  [ProductCoverExpiryDate] [datetime] NULL, ")
            strsql.AppendLine("  [ProductSerialKey] [nvarchar](40) NULL, ")
            strsql.AppendLine("  [ProductCoverSerialKey] [nvarchar](40) NULL, ")
            strsql.AppendLine("  [IsUploadProductInfoBeforeComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsReadyForDownloadFile] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [DownloadFileStartTime] [datetime] NULL, ")
            strsql.AppendLine("  [DownloadFileEndTime] [datetime] NULL, ")
            strsql.AppendLine("  [DownloadedFileName] [nvarchar](500) NULL, ")
            strsql.AppendLine("  [DownloadFileProcessLog] [nvarchar](max) NULL, ")
            strsql.AppendLine("  [IsDownloadFileComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsReadyForPOSToUpdate] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [POSUpdateStartTime] [datetime] NULL, ")
            strsql.AppendLine("  [POSUpdateEndTime] [datetime] NULL, ")
            strsql.AppendLine("  [POSUpdateProcessLog] [nvarchar](max) NULL, ")
            strsql.AppendLine("  [IsPOSUpdateComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsReadyForUploadProductInfoAfter] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [ProductVersionAfter] [nvarchar](40) NULL, ")
            strsql.AppendLine("  [ProductUpgradeDateAfter] [datetime] NULL, ")
            strsql.AppendLine("  [IsUploadProductInfoAfterComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsClientSocketRequiredToUpdate] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsReadyForDownloadClientSocketFile] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [DownloadClientSocketFileStartTime] [datetime] NULL, ")
            strsql.AppendLine("  [DownloadClientSocketFileEndTime] [datetime] NULL, ")
            strsql.AppendLine("  [DownloadClientSocketFileName] [nvarchar](500) NULL, ")
            strsql.AppendLine("  [DownloadClientSocketFileProcessLog] [nvarchar](max) NULL, ")
            strsql.AppendLine("  [IsDownloadClientSocketFileComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsReadyForClientSocketToUpdate] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [ClientSocketUpdateStartTime] [datetime] NULL, ")
            strsql.AppendLine("  [ClientSocketUpdateEndTime] [datetime] NULL, ")
            strsql.AppendLine("  [ClientSocketVersionAfter] [nvarchar](40) NULL, ")
            strsql.AppendLine("  [IsClientSocketUpdateComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [IsUpdateProcessComplete] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [CreateBy] [nvarchar](20) NULL, ")
            strsql.AppendLine("  [CreateDate] [datetime] NULL, ")
            strsql.AppendLine("  [EditBy] [nvarchar](20) NULL, ")
            strsql.AppendLine("  [EditDate] [datetime] NULL, ")
            strsql.AppendLine("  [Stamp] [int] NOT NULL, ")
            strsql.AppendLine(" CONSTRAINT [PK_AcClientSocketPOSUpdateD] PRIMARY KEY CLUSTERED  ")
            strsql.AppendLine("( ")
            strsql.AppendLine("  [AcClientSocketPOSUpdateDID] ASC ")
            strsql.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ")
            strsql.AppendLine(") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY] ")
            strsql.AppendLine("END")

            ' The same command object runs the second script with only its SQL replaced.
            SMC.SQL = strsql.ToString
            SMC.ExecuteNonQueryCommand(ErrMsg)

        Catch ex As Exception
            MessageBox.Show("Failed to execute CreateClientSocketPOSUpdateToDB." & vbCrLf & vbCrLf & ex.ToString, "Error on CreateSmartUpdaterTableToDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub Create_Table_AcGkashSetting_ToPOSDB()
        Dim ErrMsg As SmartAccErrMsgList
        Dim strsql As StringBuilder
        Dim SMC As SmartSQLClientCommand

        ErrMsg = New SmartAccErrMsgList
        Try
            strsql = New StringBuilder

            ' Guarded by IF not exists like the other creators; this table is created without a
            ' primary key.
            strsql.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcGkashSetting]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strsql.AppendLine("BEGIN")
            strsql.AppendLine("CREATE TABLE [dbo].[AcGkashSetting]( ")
            strsql.AppendLine("  [MerchantId] [nvarchar](100) NOT NULL, ")
            strsql.AppendLine("  [MerchantKey] [nvarchar](100) NOT NULL, ")
            strsql.AppendLine("  [IsSandbox] [nvarchar](1) NOT NULL, ")
            strsql.AppendLine("  [Entrydate] [datetime] NULL, ")
            strsql.AppendLine("  [MerchantTerminalID] [nvarchar](100) NULL ")
            strsql.AppendLine("  ) ON [PRIMARY] ")
            strsql.AppendLine("END")

            SMC = New SmartSQLClientCommand(strsql.ToString)
            SMC.ExecuteNonQueryCommand(ErrMsg)

        Catch ex As Exception
            MessageBox.Show("Failed to execute Create_Table_AcGkashSetting_ToPOSDB." & vbCrLf & vbCrLf & ex.ToString, "Error on Create_Table_AcGkashSetting_ToPOSDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Function Create_ClientSocket_MultiThread_Enabled() As Boolean
        ' A 'Y' flag from an earlier run means the work is already done, so nothing is executed.
        If SmartClientEmbeddedDB.Instance.IsRunScript_DynaMod_MultiThreadEnabled = "Y" Then
            Return True
        ElseIf Instance.DynaModVersionWithHotfix >= "2023.1 Build 0000 Hotfix 0010" Then
            ' InstallScript.sql already create the column, therefore no need to run the script
            SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "Y")
            Return True
        Else
            Dim Errmsg As SmartAccErrMsgList
            Dim AllScripts As String()
            Dim AllScriptPath As String

            Errmsg = New SmartAccErrMsgList
            Dim strsql, strsqlResult As String
            Dim Reg As Regex
            Dim index As Int32

            ' The script is looked for in the startup folder under a fixed file name.
            AllScriptPath = Application.StartupPath & "\" & "DynaMod_ClientSocket_2023_1_Build0003_MultiThreadEnabled.sql"
            If File.Exists(AllScriptPath) = True Then
                Reg = New Regex("^GO[ \t]*\r?$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                ' Split at lines that hold only GO in any case, the same way RunUpdateScript
                ' splits its files.
                AllScripts = Reg.Split(File.ReadAllText(AllScriptPath))

                strsqlResult = String.Empty
                index = 1
                For Each strsql In AllScripts
                    ' Only empty pieces are skipped; a piece holding just a line break is still
                    ' sent.
                    If strsql.ToString <> String.Empty Then
                        Try
                            Dim SMC As New SmartCommand(strsql)
                            SMC.ExecuteNonQueryCommandRawSQL(Errmsg)
                            ' An error reported through Errmsg without an exception ends the loop,
                            ' and the check after the loop then records 'N'.
                            If Errmsg.Count = 0 Then
                                'Do Nothing
                            Else
                                Exit For
                            End If
                        Catch ex As Exception
                            ' An exception records 'N' and returns at once, leaving any later
                            ' batches unrun.
                            SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
                            Return False
                        End Try
                        index = index + 1
                    End If
                Next
                ' Success means no batch reported any error; only then is the flag stored as 'Y'.
                If Errmsg.Count = 0 Then
                    SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "Y")
                    Return True
                End If
                SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
                Return False
            Else
                ' A missing script file records 'N' and returns False, so the next call, which
                ' finds no 'Y', checks everything again.
                SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
                Return False
            End If
        End If
    End Function

End Class
