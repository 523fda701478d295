' Gathers the version identity of this client program and passes it to an external updater, and
' also handles the database tables and SQL scripts that updating relies on. One shared instance
' holds the program path and the version values that other code sets, and getProgramCommand turns
' them into a key=value argument string. That string is handed to the updater started by
' OpenSmartUpdater or by the file-picker fallback. The shared helpers create the tracking tables
' when they are missing, then run pending script files tracked in AcSmartUpdater, or a one-off
' script whose outcome is stored as a Y/N flag in SmartClientEmbeddedDB.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Atp.FileSystem
Imports Atp.Ftp
Imports SmartAccLibrary.SmartAcc
Imports System.Text.RegularExpressions

Public Class SmartUpdaterInfo

    ''' <summary>
    ''' Created lazily by Instance on its first call and then reused, so every caller reads and
    ''' writes the same path and version values.
    ''' </summary>
    Private Shared FInstance As SmartUpdaterInfo
    ''' <summary>
    ''' Starts as the running executable's full path, set in the constructor. RunUpdateScript takes
    ''' its directory as the folder that holds the script files.
    ''' </summary>
    Private FProgramPath As String
    Private FPOSVersion As String
    Private FPOSSocketCompatibleVersion As String
    Private FiCenterVersion As String
    Private FiCenterSocketCompatibleVersion As String


#Region "############### using this to determine if this is the version for Taiwan Market"

    ''' <summary>
    ''' Key names used by getProgramCommand; each is written as Key=Value, and pairs are separated
    ''' by semicolons.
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
    ''' First location OpenSmartUpdater tries. If starting it throws, the path saved in
    ''' SmartClientEmbeddedDB is tried next, and after that the user is asked to pick the file.
    ''' </summary>
    Public Const SmartUpdaterPath As String = "C:\SmartAcc\SmartUpdater\SmartUpdater.exe"
    Public Const DEBUG_SmartUpdaterPath As String = "E:\Working Directory\SmartUpdater\SmartUpdater\bin\Debug\SmartUpdater.exe"

    Public Const ProductName As String = "DynaMod Client Socket"
    Public Const ProductVersion As String = "2025.3"
    Public Const ProductBuild As String = "0002"
    Public Const ProductPreview As String = "0000"  ' for client socket version also no need to consider pre-view version
    ''' <summary>
    ''' Kept in the same "version Build number" text form as ClientSocketVersion.
    ''' </summary>
    Public Const POSCompatibleVersion As String = "2024.2 Build 0000" ' even for DynaMod 2025, still can compatible with DynaMod 2024 because nothing had been change for pos client table and stored procedure
    Public Const iCenterCompatibleVersion As String = "2024.2 Build 0000"
    Public Const IsVersion64Bit As Boolean = True
    Public Const IsPreviewVersion As Boolean = False

    ''' <summary>
    ''' Backing field for IsCheckUpdateUsePreviewVersion. The constructor sets it to False again,
    ''' and getProgramCommand reports it as Y or N.
    ''' </summary>
    Private _IsCheckUpdateUsePreviewVersion As Boolean = False


    ''' <summary>
    ''' Written as a literal rather than built from ProductVersion and ProductBuild, so it has to be
    ''' edited by hand whenever either of them changes.
    ''' </summary>
    Public Const ClientSocketVersion As String = "2025.3 Build 0002"


#End Region

    Public Property IsCheckUpdateUsePreviewVersion As Boolean
        Get
            Return _IsCheckUpdateUsePreviewVersion
        End Get
        Set(value As Boolean)
            _IsCheckUpdateUsePreviewVersion = value
        End Set
    End Property
    Public ReadOnly Property ProgramName As String
        Get
            ' Actual AssemblyName is "DynaModClientSocket", but actual filename is "DynaModClientSocket_x64" when it become 64 bit
            ' If SmartUpdater not possible to distinguish or differentiate the AssemblyName for x86 x64, previous version will get replace by new version
            Return "DynaModClientSocket_x64"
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
    ''' Returns "N" on every call and does not read the IsPreviewVersion constant.
    ''' </summary>
    Public ReadOnly Property ProgramIsPreviewVersion As String
        Get
            Return "N"
        End Get
    End Property
    ''' <summary>
    ''' Turns the Boolean into the Y/N text the updater argument string expects.
    ''' </summary>
    Public ReadOnly Property ProgramIsCheckUpdateUsePreviewVersion As String
        Get
            If IsCheckUpdateUsePreviewVersion Then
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
        Set(ByVal value As String)
            FProgramPath = value
        End Set
    End Property

    ''' <summary>
    ''' A plain holder. In this class only its own property reads or writes the field.
    ''' </summary>
    Public Property POSVersion As String
        Get
            Return FPOSVersion
        End Get
        Set(ByVal value As String)
            FPOSVersion = value
        End Set
    End Property

    Public Property POSSocketCompatibleVersion As String
        Get
            Return FPOSSocketCompatibleVersion
        End Get
        Set(ByVal value As String)
            FPOSSocketCompatibleVersion = value
        End Set
    End Property

    Public Property iCenterVersion As String
        Get
            Return FiCenterVersion
        End Get
        Set(ByVal value As String)
            FiCenterVersion = value
        End Set
    End Property

    Private FDynaModVersion As String
    Public Property DynaModVersion As String
        Get
            Return FDynaModVersion
        End Get
        Set(ByVal value As String)
            FDynaModVersion = value
        End Set
    End Property

    Private FDynaModVersionWithHotfix As String
    ''' <summary>
    ''' Compared as text against a fixed threshold in Create_ClientSocket_MultiThread_Enabled. It
    ''' must keep the "version Build number Hotfix number" form for that comparison to order values
    ''' correctly.
    ''' </summary>
    Public Property DynaModVersionWithHotfix As String
        Get
            Return FDynaModVersionWithHotfix
        End Get
        Set(ByVal value As String)
            FDynaModVersionWithHotfix = value
        End Set
    End Property

    Public Property iCenterSocketCompatibleVersion As String
        Get
            Return FiCenterSocketCompatibleVersion
        End Get
        Set(ByVal value As String)
            FiCenterSocketCompatibleVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Protected, so outside code gets the object through Instance. ProgramPath defaults to the
    ''' running executable; it can be overwritten later through the property.
    ''' </summary>
    Protected Sub New()
        IsCheckUpdateUsePreviewVersion = False
        ProgramPath = System.Windows.Forms.Application.ExecutablePath
    End Sub

    ''' <summary>
    ''' On the first call the object is created, so the constructor's defaults apply. Every later
    ''' call returns that same object.
    ''' </summary>
    Public Shared Function Instance() As SmartUpdaterInfo
        If FInstance Is Nothing Then
            FInstance = New SmartUpdaterInfo
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' Builds eight Key=Value pairs joined by semicolons, in a fixed order. For example,
    ''' ProgramVersion and ProgramBuild come out as "ProgramVersion=2025.3;ProgramBuild=0002".
    ''' CoverYearVersion is always sent as the literal 9999, and ProgramPath is inserted as it is,
    ''' with no quoting.
    ''' </summary>
    Public Function getProgramCommand() As String
        'ProgramName=[ProgramName];ProgramVersion=[ProgramVersion];ProgramBuild=[ProgramBuildNo];ProgramPath=[ProgramPath];CoverYearVersion=[CoverYearVersion];...
        Return String.Format("{0}={1};{2}={3};{4}={5};{6}={7};{8}={9};{10}={11};{12}={13};{14}={15}", ParamProgramName, ProgramName, ParamProgramVersion, ProgramVersion, ParamProgramBuildNo, ProgramBuildNo, ParamProgramPath, ProgramPath, ParamCoverYearVersion, "9999", ParamProgramIsCheckUpdateUsePreviewVersion, ProgramIsCheckUpdateUsePreviewVersion, ParamProgramIsPreviewVersion, ProgramIsPreviewVersion, ParamProgramPreviewNo, ProgramPreviewNo)
    End Function

    Public Shared Sub KillSmartUpdater()

        ' Matches by process name without the .exe extension, so every running instance of the
        ' updater is ended.
        Dim Processes As Process() = Diagnostics.Process.GetProcessesByName("SmartUpdater")
        Dim SmartUpdater As New Process
        For Each SmartUpdater In Processes
            SmartUpdater.Kill()
            ' Waiting for each process to exit means none is still running when the caller goes
            ' on. OpenSmartUpdater depends on this before it starts a fresh copy.
            SmartUpdater.WaitForExit()
        Next
    End Sub

    Public Shared Sub Kill_EKAG20NT()
        ' Same kill-and-wait pattern as KillSmartUpdater, applied to every process with this name.
        Dim Processes As Process() = Diagnostics.Process.GetProcessesByName("Ekag20nt")
        Dim Ekag20nt As New Process
        For Each Ekag20nt In Processes
            Ekag20nt.Kill()
            Ekag20nt.WaitForExit()
        Next
    End Sub

    Public Shared Sub OpenSmartUpdater()

        ' Any running updater is ended first, so the one started below receives this program's
        ' current argument string.
        KillSmartUpdater()

        Try
            ' First attempt uses the fixed default path. An exception from Process.Start, such as
            ' a missing file, sends control to the fallbacks below.
            Process.Start(SmartUpdaterPath, SmartUpdaterInfo.Instance.getProgramCommand())
        Catch ex As Exception
            Try
                ' An empty saved path means nothing has been stored yet, so the user is asked to
                ' pick the file. If the retrieve call returns Nothing, calling ToString on it
                ' throws, and the outer Catch then opens the same picker.
                If SmartClientEmbeddedDB.Instance.retrieveSmartUpdaterPath.ToString = String.Empty Then
                    UpdateSmartUpdaterPath()
                Else
                    System.Diagnostics.Process.Start(SmartClientEmbeddedDB.Instance.retrieveSmartUpdaterPath, SmartUpdaterInfo.Instance.getProgramCommand())
                End If
            Catch ex2 As Exception
                ' Reached when the saved path fails to start as well. The picker is the last
                ' attempt, and only a failure inside it is shown to the user.
                Try
                    UpdateSmartUpdaterPath()
                Catch ex3 As Exception
                    MessageBox.Show(ex3.Message, "SmartUpdater.exe Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Asks the user for the updater executable. It stores the chosen path through
    ''' SmartClientEmbeddedDB.UpdateSmartUpdaterPath before starting it, so the next
    ''' OpenSmartUpdater fallback finds that path. Cancelling the dialog does nothing.
    ''' </summary>
    Private Shared Sub UpdateSmartUpdaterPath()
        ' through this Dialog User able to specify the new path of Smart updater
        Using op = New OpenFileDialog
            op.CheckFileExists = True
            op.CheckPathExists = True
            op.Multiselect = False
            op.Filter = "exe (*.exe)|*.exe"
            op.Title = "Select Smart Updater"

            Dim dr As DialogResult = op.ShowDialog()

            ' SafeFileName holds only the file name without its folder, so a file with that exact
            ' name is accepted from any folder. Any other name is rejected without saving.
            If dr = DialogResult.OK Then

                ' only SmartUpdater.exe selection only allowed
                If op.SafeFileName = "SmartUpdater.exe" Then
                    ' save to ClientSocketParameter Table
                    SmartClientEmbeddedDB.Instance.UpdateSmartUpdaterPath(op.FileName)

                    ' call SmartUpdater.exe again to Start the SmartUpdater
                    System.Diagnostics.Process.Start(op.FileName, SmartUpdaterInfo.Instance.getProgramCommand())

                Else
                    MessageBox.Show("Please select Smart Updater program only.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If

        End Using
    End Sub

    ''' <summary>
    ''' Create SmartUpdater Table To Database if not exists
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CreateSmartUpdaterTableToDB()
        ' Errors that SmartCommand reports into this list are not shown. Only a thrown exception
        ' reaches the message box below.
        Dim err As New SmartAccErrMsgList

        Try
            Dim sb As New System.Text.StringBuilder
            ' The existence test makes the script do nothing when the table is already there, so
            ' calling this method again is harmless.
            sb.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcSmartUpdater]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sb.AppendLine("BEGIN")
            sb.AppendLine("CREATE TABLE [dbo].[AcSmartUpdater](")
            sb.AppendLine("[ProductName] [nvarchar](50) NOT NULL, ")
            sb.AppendLine("[ProductVersion] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("[ProductBuild] [nvarchar](10) NOT NULL, ")
            ' A new script row defaults to sequence 1, not run, zero attempts and no error.
            ' RunUpdateScript selects exactly those pending rows.
            sb.AppendLine("[ScriptSeq] [int] NOT NULL DEFAULT ((1)), ")
            sb.AppendLine("[ScriptFileName] [nvarchar](50) NOT NULL, ")
            sb.AppendLine("[IsScriptRun] [nvarchar](1) NOT NULL DEFAULT (N'N'), ")
            sb.AppendLine("[ScriptRunCount] [int] NOT NULL DEFAULT ((0)), ")
            sb.AppendLine("[IsScriptRunHasError] [nvarchar](1) NOT NULL DEFAULT (N'N'), ")
            sb.AppendLine("[ScriptRunDate] [datetime] NULL, ")
            sb.AppendLine("[ErrorLog] [nvarchar](4000) NULL, ")
            ' Product, version, build and sequence together identify one script row. The UPDATE
            ' statements in RunUpdateScript match on all four columns.
            sb.AppendLine("CONSTRAINT [PK_AcSmartUpdater] PRIMARY KEY CLUSTERED")
            sb.AppendLine("(")
            sb.AppendLine("[ProductName] ASC, ")
            sb.AppendLine("[ProductVersion] ASC, ")
            sb.AppendLine("[ProductBuild] ASC, ")
            sb.AppendLine("[ScriptSeq] ASC")
            sb.AppendLine(")")
            sb.AppendLine(") ON [PRIMARY]")
            sb.AppendLine("END")

            Dim cmd As SmartCommand
            cmd = New SmartCommand(sb.ToString)
            cmd.ExecuteNonQueryCommand(err)

        Catch ex As Exception
            MessageBox.Show(String.Format("Failed to execute CreateSmartUpdaterTableToDB.{0}{0}{1}", Chr(13) & Chr(10), ex.ToString), "Error on CreateSmartUpdaterTableToDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Shared Sub RegisterScript()
    End Sub

    ''' <summary>
    ''' Runs each pending script file in ScriptSeq order and records the outcome on its
    ''' AcSmartUpdater row. A success sets IsScriptRun to Y, so that row is never picked again. A
    ''' failure adds one to ScriptRunCount and saves the error text.
    ''' </summary>
    Public Shared Sub RunUpdateScript()

        Dim errmsg As New SmartAccErrMsgList
        Dim cmd As SmartCommand
        Dim tb As DataTable

        Try

            ' Only rows that have not succeeded and have ScriptRunCount at 3 or below are retried.
            ' That allows up to four attempts: a row whose fourth attempt fails goes from 3 to 4
            ' and drops out of this query. The ordering is by ScriptSeq alone, across all
            ' products.
            cmd = New SmartCommand("Select ProductName, ProductVersion, ProductBuild, ScriptSeq, ScriptFileName From AcSmartUpdater Where IsScriptRun = 'N' and ScriptRunCount <=3 ORDER BY ScriptSeq")
            tb = cmd.ExecuteDataTable(errmsg)

            ' The whole result is read into tb before the loop, so reusing cmd below for the
            ' script text and the status updates does not disturb the rows being walked.
            For Each row As DataRow In tb.Rows

                ' Script files are looked up in the folder of ProgramPath, which by default is the
                ' folder of the running executable.
                Dim ScriptFile As String = System.IO.Path.GetDirectoryName(SmartUpdaterInfo.Instance.ProgramPath) & "\" & row("ScriptFileName").ToString()

                ' A row whose file is missing is skipped without any update, so its count stays
                ' the same and it is tried again on every later run.
                If IO.File.Exists(ScriptFile) Then

                    ' GO is a batch separator understood by client tools, not T-SQL the server
                    ' accepts. Each line holding only GO therefore splits the file, and every
                    ' piece is sent as its own command.
                    Dim rxt As New System.Text.RegularExpressions.Regex("^GO[ \t]*\r?$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim str As String = IO.File.ReadAllText(ScriptFile)
                    ' With Multiline, $ matches just before the newline, and \r? takes the
                    ' carriage return. For example, "A\r\nGO\r\nB" splits into "A\r\n" and "\nB".
                    Dim rt As String() = rxt.Split(str)
                    Dim el As New SmartAccErrMsgList

                    ' Pieces are sent in file order. Empty pieces are not filtered out here,
                    ' unlike in Create_ClientSocket_MultiThread_Enabled.
                    For Each tf As String In rt
                        cmd.SQL = tf
                        Try
                            cmd.ExecuteNonQueryCommand(el)
                        Catch ex As Exception
                            ' Only a thrown exception stops the remaining pieces. Errors that the
                            ' command adds to el without throwing let the loop go on, but they
                            ' still mark the row as failed below.
                            el.Add(ex.ToString)
                            Exit For
                        End Try
                    Next

                    With cmd
                        ' Any entry in el, whether thrown or reported, selects the failure branch.
                        ' On failure IsScriptRun is left unchanged and the joined error text goes
                        ' to ErrorLog.
                        If el.Count = 0 Then
                            .SQL = "UPDATE AcSmartUpdater SET IsScriptRun = @IsScriptRun#s, ScriptRunCount = ScriptRunCount + 1, IsScriptRunHasError = @IsScriptRunHasError#s, ScriptRunDate=GetDate() WHERE ProductName = @ProductName#s AND ProductVersion = @ProductVersion#s AND ProductBuild = @ProductBuild#s AND ScriptSeq = @ScriptSeq#s "
                            .SetParameter("IsScriptRun", "Y")
                            .SetParameter("IsScriptRunHasError", "N")
                            .SetParameter("ProductName", row("ProductName").ToString)
                            .SetParameter("ProductVersion", row("ProductVersion").ToString)
                            .SetParameter("ProductBuild", row("ProductBuild").ToString)
                            .SetParameter("ScriptSeq", row("ScriptSeq").ToString)
                            ' This status update reports into the same el list, and nothing reads
                            ' el after it.
                            .ExecuteNonQueryCommand(el)
                        Else
                            .SQL = "UPDATE AcSmartUpdater SET ScriptRunCount = ScriptRunCount + 1, IsScriptRunHasError = @IsScriptRunHasError#s, ErrorLog = @ErrorLog#s, ScriptRunDate=GetDate() WHERE ProductName = @ProductName#s AND ProductVersion = @ProductVersion#s AND ProductBuild = @ProductBuild#s AND ScriptSeq = @ScriptSeq#s "
                            .SetParameter("IsScriptRunHasError", "Y")
                            .SetParameter("ErrorLog", el.Text)
                            .SetParameter("ProductName", row("ProductName").ToString)
                            .SetParameter("ProductVersion", row("ProductVersion").ToString)
                            .SetParameter("ProductBuild", row("ProductBuild").ToString)
                            .SetParameter("ScriptSeq", row("ScriptSeq").ToString)
                            .ExecuteNonQueryCommand(el)
                        End If
                    End With
                End If
            Next
        Catch ex As Exception
            ' Any exception outside the per-piece handler, including one from the status updates,
            ' stops the processing of all remaining rows and is shown once.
            errmsg.Add(ex.ToString)
            MessageBox.Show(errmsg.Text, "Failed to execute RunUpdateScript", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Function RunUpdateScriptForPOS() As Boolean
        If SmartClientEmbeddedDB.Instance.IsRunScript_2018_3_0003 = "Y" Then
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ends any running switcher, then starts it with a key=value argument string that asks it to
    ''' replace this program's x64 files with the contents of x86.zip. Both the zip and the switcher
    ''' are expected under the startup folder.
    ''' </summary>
    Public Shared Sub DoSwitch_x86_x64()
        ' Close SmartSwitcherX.exe If it Running
        Dim Processes As Process() = Process.GetProcessesByName("SmartSwitcherX")
        Dim SmartSwitchX As New Process
        ' Every instance is killed and waited on first, so the switcher started below is the only
        ' one running.
        For Each SmartSwitchX In Processes
            SmartSwitchX.Kill()
            SmartSwitchX.WaitForExit()
        Next

        Dim TargetZipFullFileName As String = String.Empty
        Dim TargetDeployToDirectory As String = String.Empty
        Dim TargetProgramFullFileName As String = String.Empty
        Dim TargetChangeFrom As String = String.Empty
        Dim TargetChangeTo As String = String.Empty

        TargetDeployToDirectory = System.Windows.Forms.Application.StartupPath
        TargetProgramFullFileName = System.Windows.Forms.Application.ExecutablePath
        TargetChangeFrom = "x64"
        TargetChangeTo = "x86"

        ' The archive is expected directly in the startup folder, next to the running executable.
        TargetZipFullFileName = String.Format("{0}\x86.zip", System.Windows.Forms.Application.StartupPath)

        ' Same Key=Value;Key=Value form as getProgramCommand. Paths are inserted without quoting.
        Dim Para As String = String.Format("{0}={1};{2}={3};{4}={5};{6}={7};{8}={9}", "TargetZipFullFileName", TargetZipFullFileName, "TargetDeployToDirectory", TargetDeployToDirectory, "TargetProgramFullFileName", TargetProgramFullFileName, "TargetChangeFrom", TargetChangeFrom, "TargetChangeTo", TargetChangeTo)

        Try
            ' A missing switcher or a failed start only produces a message. This program keeps
            ' running either way.
            System.Diagnostics.Process.Start(String.Format("{0}\SmartSwitcherX\SmartSwitcherX.exe", System.Windows.Forms.Application.StartupPath), Para)
        Catch ex As Exception
            MessageBox.Show("Failed to start Smart Switcher Program. (SmartSwitcherX.exe)", "Smart Switcher", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Create ClientSocket POS Update Tables To POS Database if not exists
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CreateClientSocketPOSUpdateToPOSDB()
        ' Both table scripts report into this one list, and neither result is checked.
        Dim err As New SmartAccErrMsgList

        Try
            Dim sb As New System.Text.StringBuilder
            ' Each table is created only when sysobjects shows no user table with that name, so
            ' repeated calls leave existing tables and data alone.
            sb.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketPOSUpdateM]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sb.AppendLine("BEGIN")
            sb.AppendLine("CREATE TABLE [dbo].[AcClientSocketPOSUpdateM]( ")
            sb.AppendLine("  [AcClientSocketPOSUpdateMID] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("  [AcClientSocketPOSUpdateMDesc] [nvarchar](100) NOT NULL, ")
            sb.AppendLine("  [AcCompanyID] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("  [DocumentDate] [datetime] NOT NULL, ")
            sb.AppendLine("  [IsActive] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [FTPPathTouchPOS] [nvarchar](500) NOT NULL, ")
            sb.AppendLine("  [FTPPathTouchFNB] [nvarchar](500) NOT NULL, ")
            sb.AppendLine("  [FTPPathClientSocket] [nvarchar](500) NOT NULL, ")
            sb.AppendLine("  [CreateBy] [nvarchar](20) NULL, ")
            sb.AppendLine("  [CreateDate] [datetime] NULL, ")
            sb.AppendLine("  [EditBy] [nvarchar](20) NULL, ")
            sb.AppendLine("  [EditDate] [datetime] NULL, ")
            sb.AppendLine("  [Stamp] [int] NOT NULL, ")
            sb.AppendLine("  [FTPPathClientSocketX64] [nvarchar](500) NOT NULL, ")
            sb.AppendLine(" CONSTRAINT [PK_AcClientSocketPOSUpdateM] PRIMARY KEY CLUSTERED  ")
            sb.AppendLine("( ")
            sb.AppendLine("  [AcClientSocketPOSUpdateMID] ASC ")
            sb.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ")
            sb.AppendLine(") ON [PRIMARY] ")
            sb.AppendLine("END")

            Dim cmd As SmartSQLClientCommand
            cmd = New SmartSQLClientCommand(sb.ToString)
            cmd.ExecuteNonQueryCommand(err)

            ' Clears the builder so the same StringBuilder and command object can be reused for
            ' the second table.
            sb.Length = 0
            sb.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketPOSUpdateD]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sb.AppendLine("BEGIN")
            sb.AppendLine("CREATE TABLE [dbo].[AcClientSocketPOSUpdateD]( ")
            sb.AppendLine("  [AcClientSocketPOSUpdateDID] [nvarchar](40) NOT NULL, ")
            ' Refers to the master table's key column, but no foreign key is declared, so the
            ' database does not enforce the link.
            sb.AppendLine("  [AcClientSocketPOSUpdateMID] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("  [ItemNo] [int] NOT NULL, ")
            sb.AppendLine("  [ItemDisplaySeq] [numeric](18, 2) NOT NULL, ")
            sb.AppendLine("  [AcClientSocketID] [nvarchar](40) NOT NULL, ")
            sb.AppendLine("  [AcCompanyID] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("  [AcLocationID] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("  [TerminalID] [nvarchar](20) NOT NULL, ")
            sb.AppendLine("  [ProcessStage] [nvarchar](20) NULL, ")
            sb.AppendLine("  [ProcessLog] [nvarchar](max) NULL, ")
            ' Each stage of an update is tracked by Y/N columns and start and end times on the
            ' same row, covering upload before, file download, POS update, upload after and the
            ' client program's own update.
            sb.AppendLine("  [IsRequestUpdate] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsUpdateProcessInitiated] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsReadyForUploadProductInfoBefore] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [ProductName] [nvarchar](20) NULL, ")
            sb.AppendLine("  [ProductVersionBefore] [nvarchar](40) NULL, ")
            sb.AppendLine("  [ProductUpgradeDateBefore] [datetime] NULL, ")
            sb.AppendLine("  [ClientSocketVersionBefore] [nvarchar](40) NULL, ")
            sb.AppendLine("  [ProductCoverExpiryDate] [datetime] NULL, ")
            sb.AppendLine("  [ProductSerialKey] [nvarchar](40) NULL, ")
            sb.AppendLine("  [ProductCoverSerialKey] [nvarchar](40) NULL, ")
            sb.AppendLine("  [IsUploadProductInfoBeforeComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsReadyForDownloadFile] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [DownloadFileStartTime] [datetime] NULL, ")
            sb.AppendLine("  [DownloadFileEndTime] [datetime] NULL, ")
            sb.AppendLine("  [DownloadedFileName] [nvarchar](500) NULL, ")
            sb.AppendLine("  [DownloadFileProcessLog] [nvarchar](max) NULL, ")
            sb.AppendLine("  [IsDownloadFileComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsReadyForPOSToUpdate] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [POSUpdateStartTime] [datetime] NULL, ")
            sb.AppendLine("  [POSUpdateEndTime] [datetime] NULL, ")
            sb.AppendLine("  [POSUpdateProcessLog] [nvarchar](max) NULL, ")
            sb.AppendLine("  [IsPOSUpdateComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsReadyForUploadProductInfoAfter] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [ProductVersionAfter] [nvarchar](40) NULL, ")
            sb.AppendLine("  [ProductUpgradeDateAfter] [datetime] NULL, ")
            sb.AppendLine("  [IsUploadProductInfoAfterComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsClientSocketRequiredToUpdate] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsReadyForDownloadClientSocketFile] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [DownloadClientSocketFileStartTime] [datetime] NULL, ")
            sb.AppendLine("  [DownloadClientSocketFileEndTime] [datetime] NULL, ")
            sb.AppendLine("  [DownloadClientSocketFileName] [nvarchar](500) NULL, ")
            sb.AppendLine("  [DownloadClientSocketFileProcessLog] [nvarchar](max) NULL, ")
            sb.AppendLine("  [IsDownloadClientSocketFileComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsReadyForClientSocketToUpdate] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [ClientSocketUpdateStartTime] [datetime] NULL, ")
            sb.AppendLine("  [ClientSocketUpdateEndTime] [datetime] NULL, ")
            sb.AppendLine("  [ClientSocketVersionAfter] [nvarchar](40) NULL, ")
            sb.AppendLine("  [IsClientSocketUpdateComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [IsUpdateProcessComplete] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [CreateBy] [nvarchar](20) NULL, ")
            sb.AppendLine("  [CreateDate] [datetime] NULL, ")
            sb.AppendLine("  [EditBy] [nvarchar](20) NULL, ")
            sb.AppendLine("  [EditDate] [datetime] NULL, ")
            sb.AppendLine("  [Stamp] [int] NOT NULL, ")
            sb.AppendLine(" CONSTRAINT [PK_AcClientSocketPOSUpdateD] PRIMARY KEY CLUSTERED  ")
            sb.AppendLine("( ")
            sb.AppendLine("  [AcClientSocketPOSUpdateDID] ASC ")
            sb.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ")
            sb.AppendLine(") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY] ")
            sb.AppendLine("END")

            ' Reuses the command created for the first table with the new SQL text. If the first
            ' call threw, this second table is never attempted.
            cmd.SQL = sb.ToString
            cmd.ExecuteNonQueryCommand(err)

        Catch ex As Exception
            MessageBox.Show(String.Format("Failed to execute CreateClientSocketPOSUpdateToDB.{0}{0}{1}", Chr(13) & Chr(10), ex.ToString), "Error on CreateSmartUpdaterTableToDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub Create_Table_AcGkashSetting_ToPOSDB()
        Dim err As New SmartAccErrMsgList

        Try
            Dim sb As New System.Text.StringBuilder
            ' Same create-if-missing pattern. This table has no primary key, so duplicate rows are
            ' possible.
            sb.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcGkashSetting]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sb.AppendLine("BEGIN")
            sb.AppendLine("CREATE TABLE [dbo].[AcGkashSetting]( ")
            sb.AppendLine("  [MerchantId] [nvarchar](100) NOT NULL, ")
            sb.AppendLine("  [MerchantKey] [nvarchar](100) NOT NULL, ")
            sb.AppendLine("  [IsSandbox] [nvarchar](1) NOT NULL, ")
            sb.AppendLine("  [Entrydate] [datetime] NULL, ")
            sb.AppendLine("  [MerchantTerminalID] [nvarchar](100) NULL ")
            sb.AppendLine("  ) ON [PRIMARY] ")
            sb.AppendLine("END")

            Dim cmd As SmartSQLClientCommand
            cmd = New SmartSQLClientCommand(sb.ToString)
            cmd.ExecuteNonQueryCommand(err)

        Catch ex As Exception
            MessageBox.Show(String.Format("Failed to execute Create_Table_AcGkashSetting_ToPOSDB.{0}{0}{1}", Chr(13) & Chr(10), ex.ToString), "Error on Create_Table_AcGkashSetting_ToPOSDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the multi-thread script has been applied or is not needed, and stores the
    ''' result as a Y/N flag in SmartClientEmbeddedDB. Only a stored Y skips the work, so after a
    ''' failure the script is tried again on the next call.
    ''' </summary>
    Public Shared Function Create_ClientSocket_MultiThread_Enabled() As Boolean

        If SmartClientEmbeddedDB.Instance.IsRunScript_DynaMod_MultiThreadEnabled = "Y" Then
            Return True
        ElseIf Instance.DynaModVersionWithHotfix >= "2023.1 Build 0000 Hotfix 0010" Then
            SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "Y")
            Return True
        End If

        Dim err As New SmartAccErrMsgList
        ' The script is looked up in the startup folder of the running executable, not in the
        ' folder of ProgramPath.
        Dim ScriptFile As String = Application.StartupPath & "\DynaMod_ClientSocket_2023_1_Build0003_MultiThreadEnabled.sql"

        If File.Exists(ScriptFile) Then
            Dim rxt As New Regex("^GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Dim str As String = File.ReadAllText(ScriptFile)
            ' Splits on lines that contain only GO, the same way RunUpdateScript does.
            Dim rt As String() = rxt.Split(str)
            Dim minValue As String = String.Empty
            Dim lCount As Integer = 1
            Dim lDivider As Integer = 0

            lDivider = rt.Length

            For Each tf As String In rt
                ' Skips only pieces that are exactly empty. A piece made only of line breaks is
                ' still sent.
                If tf.ToString() <> String.Empty Then
                    Try
                        Dim cmd As New SmartCommand(tf)
                        cmd.ExecuteNonQueryCommandRawSQL(err)
                        ' err is shared by every piece, so the first reported error stops the
                        ' script and records N. Pieces that already ran stay applied.
                        If err.Count <> 0 Then
                            SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
                            Return False
                        End If
                    Catch ex As Exception
                        SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
                        Return False
                    End Try

                    lCount = lCount + 1
                End If
            Next

            ' Reached only when every non-empty piece ran with no reported error and no exception.
            SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "Y")
            Return True

        Else
            ' A missing script file also records N and returns False, so the next call looks for
            ' the file again.
            SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
            Return False
        End If

    End Function


End Class
