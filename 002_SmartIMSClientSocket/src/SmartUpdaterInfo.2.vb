' Describes the running client program to an external updater program, starts and stops helper
' processes, and prepares database tables for scripted and remote updates. A single shared
' instance holds fixed product identity plus settable version fields. getProgramCommand packs the
' name, version, build and path into one semicolon-separated key=value string, which is passed as
' the argument when the updater is launched. OpenSmartUpdater tries a fixed path first, then a
' path stored in the embedded database, then a file picker that saves the chosen path.
' RunUpdateScript executes pending script files listed in the tracking table that
' CreateSmartUpdaterTableToDB creates, and records success or failure per row.
Imports SmartAccLibrary

Public Class SmartUpdaterInfo
    ''' <summary>
    ''' Set by the first call to Instance and returned unchanged on every later call, so all shared
    ''' routines build the command string from the same ProgramPath.
    ''' </summary>
    Private Shared FInstance As SmartUpdaterInfo

    ''' <summary>
    ''' Fixed name sent to the updater under the ProgramName key; it cannot be set, unlike
    ''' ProgramPath.
    ''' </summary>
    Public ReadOnly Property ProgramName As String
        Get
            Return "DynaModClientSocket_Contoso_x64"
        End Get
    End Property

    ''' <summary>
    ''' ProductVersion and ProductBuild also feed ProgramVersion and ProgramBuildNo, so editing them
    ''' changes what the updater is told.
    ''' </summary>
    Public Const ProductName As String = "DynaMod Client Socket"
    Public Const ProductVersion As String = "2024.3"
    Public Const ProductBuild As String = "0008"
    ''' <summary>
    ''' The compatibility strings use the "version Build nnnn" form, and ClientSocketVersion repeats
    ''' ProductVersion and ProductBuild in that form: 2024.3 with 0008 gives "2024.3 Build 0008".
    ''' They are separate literals, so they must be kept in step by hand.
    ''' </summary>
    Public Const POSCompatibleVersion As String = "2024.3 Build 0000"
    Public Const iCenterCompatibleVersion As String = "2024.3 Build 0000"
    Public Const IsVersion64Bit As Boolean = True
    Public Const ClientSocketVersion As String = "2024.3 Build 0008"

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

    ''' <summary>
    ''' Filled by the constructor with the executable path. RunUpdateScript takes its folder as the
    ''' place to look for script files, so assigning a different path moves that lookup.
    ''' </summary>
    Private FProgramPath As String
    Public Property ProgramPath As String
        Get
            Return FProgramPath
        End Get
        Set(value As String)
            FProgramPath = value
        End Set
    End Property

    ''' <summary>
    ''' The version fields from here down are only stored and returned. Nothing in this class reads
    ''' them.
    ''' </summary>
    Private FPOSVersion As String
    Public Property POSVersion As String
        Get
            Return FPOSVersion
        End Get
        Set(value As String)
            FPOSVersion = value
        End Set
    End Property

    Private FPOSSocketCompatibleVersion As String
    Public Property POSSocketCompatibleVersion As String
        Get
            Return FPOSSocketCompatibleVersion
        End Get
        Set(value As String)
            FPOSSocketCompatibleVersion = value
        End Set
    End Property

    Private FiCenterVersion As String
    Public Property iCenterVersion As String
        Get
            Return FiCenterVersion
        End Get
        Set(value As String)
            FiCenterVersion = value
        End Set
    End Property

    Private FDynaModVersion As String
    Public Property DynaModVersion As String
        Get
            Return FDynaModVersion
        End Get
        Set(value As String)
            FDynaModVersion = value
        End Set
    End Property

    Private FDynaModVersionWithHotfix As String
    Public Property DynaModVersionWithHotfix As String
        Get
            Return FDynaModVersionWithHotfix
        End Get
        Set(value As String)
            FDynaModVersionWithHotfix = value
        End Set
    End Property

    Private FiCenterSocketCompatibleVersion As String
    Public Property iCenterSocketCompatibleVersion As String
        Get
            Return FiCenterSocketCompatibleVersion
        End Get
        Set(value As String)
            FiCenterSocketCompatibleVersion = value
        End Set
    End Property


    ''' <summary>
    ''' These are the keys of the argument string that getProgramCommand builds, so renaming one
    ''' changes the text the launched updater receives.
    ''' </summary>
    Public Const ParamProgramName As String = "ProgramName"
    Public Const ParamProgramVersion As String = "ProgramVersion"
    Public Const ParamProgramBuildNo As String = "ProgramBuild"
    Public Const ParamProgramPath As String = "ProgramPath"
    Public Const ParamCoverYearVersion As String = "CoverYearVersion"

    ''' <summary>
    ''' First location tried by OpenSmartUpdater. The debug path below is not referenced in this
    ''' class.
    ''' </summary>
    Public Const SmartUpdaterPath As String = "C:\SmartAcc\SmartUpdater\SmartUpdater.exe"
    Public Const DEBUG_SmartUpdaterPath As String = "E:\Working Directory\SmartUpdater\SmartUpdater\bin\Debug\SmartUpdater.exe"


    ''' <summary>
    ''' Because the constructor is protected, only Instance or a derived type can create an object.
    ''' ProgramPath is captured once, at creation.
    ''' </summary>
    Protected Sub New()
        ProgramPath = Application.ExecutablePath
    End Sub

    ''' <summary>
    ''' The instance is created lazily on first use; later calls return the same object.
    ''' </summary>
    Public Shared Function Instance() As SmartUpdaterInfo
        If FInstance Is Nothing Then
            FInstance = New SmartUpdaterInfo
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' Example result:
    ''' "ProgramName=&lt;name&gt;;ProgramVersion=2024.3;ProgramBuild=0008;ProgramPath=&lt;exe
    ''' path&gt;;CoverYearVersion=9999". Values are inserted as they are, with no quoting.
    ''' </summary>
    Public Function getProgramCommand() As String

        Return String.Format("{0}={1};{2}={3};{4}={5};{6}={7};{8}={9}",
                             ParamProgramName, ProgramName, ParamProgramVersion, ProgramVersion, ParamProgramBuildNo, ProgramBuildNo,
                             ParamProgramPath, ProgramPath, ParamCoverYearVersion, "9999")

    End Function


    ''' <summary>
    ''' Any running updater is stopped before a new one starts, so only one copy runs and it gets
    ''' the current arguments. If a launch fails, the next source for the path is tried: fixed path,
    ''' then stored path, then user selection.
    ''' </summary>
    Public Shared Sub OpenSmartUpdater()
        KillSmartUpdater()

        Try
            ' Process.Start throws when the file cannot be started, which moves control to the
            ' stored-path attempt.
            System.Diagnostics.Process.Start(SmartUpdaterPath, Instance.getProgramCommand)
        Catch ex As Exception
            Try

                ' An empty stored path means none has been recorded yet, so the user is asked
                ' straight away and the stored-path launch is skipped.
                If (SmartClientEmbeddedDB.Instance.retrieveSmartUpdaterPath.ToString = String.Empty) Then
                    UpdateSmartUpdaterPath()
                    Exit Sub
                End If

                ' Second attempt, using the path the picker saved on an earlier run.
                System.Diagnostics.Process.Start(SmartClientEmbeddedDB.Instance.retrieveSmartUpdaterPath, Instance.getProgramCommand)
            Catch exS As Exception
                Try
                    ' The stored path also failed, so the user picks again. Only an exception from
                    ' the picker itself reaches the message box.
                    UpdateSmartUpdaterPath()

                Catch exE As Exception
                    MessageBox.Show(exE.Message, "SmartUpdater.exe Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' GetProcessesByName matches the process name without ".exe". Each match is killed and then
    ''' waited on, so the method returns only after every match has exited, unless Kill throws.
    ''' </summary>
    Public Shared Sub KillSmartUpdater()
        Dim SmartUpdaterProcess() As Process = System.Diagnostics.Process.GetProcessesByName("SmartUpdater")
        Dim P As New Process
        For Each P In SmartUpdaterProcess
            P.Kill()
            ' Waiting here makes sure the old process has ended before OpenSmartUpdater starts a
            ' new one.
            P.WaitForExit()
        Next

    End Sub

    ''' <summary>
    ''' Uses the same kill-and-wait pattern for a different process name. It is not called from this
    ''' class.
    ''' </summary>
    Public Shared Sub Kill_EKAG20NT()
        Dim SmartUpdaterProcess() As Process = System.Diagnostics.Process.GetProcessesByName("Ekag20nt")
        Dim P As New Process
        For Each P In SmartUpdaterProcess
            P.Kill()
            P.WaitForExit()
        Next

    End Sub

    ''' <summary>
    ''' Cancelling the dialog does nothing. A file is accepted only if its bare name, without the
    ''' folder, equals SmartUpdater.exe. On a match, the full path is saved to the embedded database
    ''' before launching, so the next OpenSmartUpdater call can use it.
    ''' </summary>
    Private Shared Sub UpdateSmartUpdaterPath()
        Using fDialog As New OpenFileDialog()
            fDialog.CheckFileExists = True
            fDialog.CheckPathExists = True
            fDialog.Multiselect = False
            fDialog.Filter = "exe (*.exe)|*.exe"
            fDialog.Title = "Select Smart Updater"

            If fDialog.ShowDialog() = DialogResult.OK Then
                If fDialog.SafeFileName = "SmartUpdater.exe" Then
                    SmartClientEmbeddedDB.Instance.UpdateSmartUpdaterPath(fDialog.FileName)
                    System.Diagnostics.Process.Start(fDialog.FileName, Instance.getProgramCommand)
                Else
                    MessageBox.Show("Please select Smart Updater program only.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Using
    End Sub


    ''' <summary>
    ''' The IF not exists check on sysobjects makes this safe to run repeatedly, because an existing
    ''' table is left untouched. The key (product name, version, build, script sequence) lets each
    ''' product build register several numbered scripts. New rows default to not run, zero runs and
    ''' no error.
    ''' </summary>
    Public Shared Sub CreateSmartUpdaterTableToDB()
        Dim ErrorList As New SmartAccErrMsgList
        Try

            Dim strSQL As New System.Text.StringBuilder
            strSQL.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcSmartUpdater]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strSQL.AppendLine("BEGIN")
            strSQL.AppendLine("CREATE TABLE [dbo].[AcSmartUpdater](")
            strSQL.AppendLine("[ProductName] [nvarchar](50) NOT NULL, ")
            strSQL.AppendLine("[ProductVersion] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("[ProductBuild] [nvarchar](10) NOT NULL, ")
            strSQL.AppendLine("[ScriptSeq] [int] NOT NULL DEFAULT ((1)), ")
            strSQL.AppendLine("[ScriptFileName] [nvarchar](50) NOT NULL, ")
            strSQL.AppendLine("[IsScriptRun] [nvarchar](1) NOT NULL DEFAULT (N'N'), ")
            strSQL.AppendLine("[ScriptRunCount] [int] NOT NULL DEFAULT ((0)), ")
            strSQL.AppendLine("[IsScriptRunHasError] [nvarchar](1) NOT NULL DEFAULT (N'N'), ")
            strSQL.AppendLine("[ScriptRunDate] [datetime] NULL, ")
            strSQL.AppendLine("[ErrorLog] [nvarchar](4000) NULL, ")
            strSQL.AppendLine("CONSTRAINT [PK_AcSmartUpdater] PRIMARY KEY CLUSTERED")
            strSQL.AppendLine("(")
            strSQL.AppendLine("[ProductName] ASC, ")
            strSQL.AppendLine("[ProductVersion] ASC, ")
            strSQL.AppendLine("[ProductBuild] ASC, ")
            strSQL.AppendLine("[ScriptSeq] ASC")
            strSQL.AppendLine(")")
            strSQL.AppendLine(") ON [PRIMARY]")
            strSQL.AppendLine("END")

            ' Errors that the command records in ErrorList are not displayed here. Only an
            ' exception that escapes reaches the message box.
            Dim cmd As SmartCommand = New SmartCommand(strSQL.ToString)
            cmd.ExecuteNonQueryCommand(ErrorList)

        Catch ex As Exception
            MessageBox.Show($"Failed to execute CreateSmartUpdaterTableToDB.{vbCrLf}{vbCrLf}{ex}", "Error on CreateSmartUpdaterTableToDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub RegisterScript()
    End Sub

    ''' <summary>
    ''' Selects pending rows (IsScriptRun 'N' and ScriptRunCount at most 3) in ScriptSeq order and
    ''' runs each script file found beside the executable. A row whose file is missing is skipped
    ''' without any update, so it stays pending. A script that keeps failing is picked up at counts
    ''' 0, 1, 2 and 3, four runs in all, and once the count reaches 4 it is no longer selected.
    ''' </summary>
    Public Shared Sub RunUpdateScript()
        Dim ErrorList As New SmartAccErrMsgList
        Try

            Dim cmd As SmartCommand = New SmartCommand("Select ProductName, ProductVersion, ProductBuild, ScriptSeq, ScriptFileName From AcSmartUpdater Where IsScriptRun = 'N' and ScriptRunCount <=3 ORDER BY ScriptSeq")
            Dim dataTable As DataTable = cmd.ExecuteDataTable(ErrorList)
            For Each dr As DataRow In dataTable.Rows
                ' Example: if ProgramPath is C:\App\Client.exe and ScriptFileName is a.sql, the
                ' file looked for is C:\App\a.sql.
                Dim fileWithPath = System.IO.Path.GetDirectoryName(SmartUpdaterInfo.Instance.ProgramPath) & "\" & dr("ScriptFileName").ToString
                If System.IO.File.Exists(fileWithPath) Then
                    ' to split sql script since GO must need to be single command
                    Dim Reg = New System.Text.RegularExpressions.Regex("^GO[ \t]*\r?$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)
                    ' Multiline makes ^ and $ match at each line, and \r? allows CRLF files. Only
                    ' a line holding GO plus trailing spaces or tabs separates batches, and that
                    ' line is dropped. For example, "CREATE ...\r\nGO\r\nINSERT ..." splits into
                    ' two batches. A GO line that has other text after it is not a separator.
                    Dim sqlList() As String = Reg.Split(System.IO.File.ReadAllText(fileWithPath))

                    ' A fresh list for each script keeps one script's errors from marking the next
                    ' script as failed.
                    Dim CmdErrorListScript As New SmartAccErrMsgList
                    Dim needBreak As Boolean
                    For Each sql In sqlList
                        ' The command object from the SELECT is reused, and only its SQL text
                        ' changes for each batch and for the status update.
                        cmd.SQL = sql
                        Try
                            ' Errors the command adds to the list without throwing do not stop the
                            ' loop. Only an exception skips the remaining batches of this script.
                            cmd.ExecuteNonQueryCommand(CmdErrorListScript)
                        Catch ex As Exception
                            CmdErrorListScript.Add(ex.ToString)
                            needBreak = True
                            Exit For
                        End Try
                    Next
                    ' A script counts as successful only if no batch added anything to the list.
                    If CmdErrorListScript.Count = 0 Then
                        ' update fully sucess to database
                        cmd.SQL = "UPDATE AcSmartUpdater SET IsScriptRun = @IsScriptRun#s, ScriptRunCount = ScriptRunCount + 1, IsScriptRunHasError = @IsScriptRunHasError#s, ScriptRunDate=GetDate() WHERE ProductName = @ProductName#s AND ProductVersion = @ProductVersion#s AND ProductBuild = @ProductBuild#s AND ScriptSeq = @ScriptSeq#s "
                        cmd.SetParameter("IsScriptRun", "Y")
                        cmd.SetParameter("IsScriptRunHasError", "N")
                        cmd.SetParameter("ProductName", dr("ProductName").ToString)
                        cmd.SetParameter("ProductVersion", dr("ProductVersion").ToString)
                        cmd.SetParameter("ProductBuild", dr("ProductBuild").ToString)
                        cmd.SetParameter("ScriptSeq", dr("ScriptSeq").ToString)
                        ' Any error from this status update goes into the same list, which is not
                        ' read afterwards.
                        cmd.ExecuteNonQueryCommand(CmdErrorListScript)
                    Else
                        ' IsScriptRun stays 'N' and the count goes up by one, so the row is
                        ' retried on the next call until the count passes 3. The joined error text
                        ' of the failed run is stored in ErrorLog.
                        cmd.SQL = "UPDATE AcSmartUpdater SET ScriptRunCount = ScriptRunCount + 1, IsScriptRunHasError = @IsScriptRunHasError#s, ErrorLog = @ErrorLog#s, ScriptRunDate=GetDate() WHERE ProductName = @ProductName#s AND ProductVersion = @ProductVersion#s AND ProductBuild = @ProductBuild#s AND ScriptSeq = @ScriptSeq#s "
                        cmd.SetParameter("IsScriptRunHasError", "Y")
                        cmd.SetParameter("ErrorLog", CmdErrorListScript.Text)

                        cmd.SetParameter("ProductName", dr("ProductName").ToString)
                        cmd.SetParameter("ProductVersion", dr("ProductVersion").ToString)
                        cmd.SetParameter("ProductBuild", dr("ProductBuild").ToString)
                        cmd.SetParameter("ScriptSeq", dr("ScriptSeq").ToString)
                        cmd.ExecuteNonQueryCommand(CmdErrorListScript)
                    End If

                End If
            Next
        Catch ex As Exception
            ' An exception from the SELECT or from reading a file ends the whole run. Rows already
            ' handled keep their status updates.
            ErrorList.Add(ex.ToString)
            MessageBox.Show($"{ErrorList.Text}", "Failed to execute RunUpdateScript", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Function RunUpdateScriptForPOS() As Boolean
        If SmartClientEmbeddedDB.Instance.IsRunScript_2018_3_0003 = "Y" Then
            Return False
        Else
        End If
    End Function


    ''' <summary>
    ''' Stops any running switcher, then launches it from the SmartSwitcherX subfolder with a
    ''' key=value argument string shaped like getProgramCommand's. The direction is fixed as x64 to
    ''' x86, matching IsVersion64Bit being True.
    ''' </summary>
    Public Shared Sub DoSwitch_x86_x64()
        Dim SmartSwitcherXProcess() As Process = System.Diagnostics.Process.GetProcessesByName("SmartSwitcherX")
        Dim P As New Process
        For Each P In SmartSwitcherXProcess
            P.Kill()
            P.WaitForExit()
        Next

        Dim targetZipFullFileName As String = String.Empty
        Dim targetDeployToDirectory As String = String.Empty
        Dim targetProgramFullFileName As String = String.Empty
        Dim targetChangeFrom As String = String.Empty
        Dim targetChangeTo As String = String.Empty

        targetDeployToDirectory = Application.StartupPath()
        targetProgramFullFileName = Application.ExecutablePath()

        targetChangeFrom = "x64"
        targetChangeTo = "x86"

        ' Example: if StartupPath is C:\App, the archive handed to the switcher is C:\App\x86.zip.
        targetZipFullFileName = String.Format("{0}\x86.zip", Application.StartupPath)

        Dim param As String = String.Format("{0}={1};{2}={3};{4}={5};{6}={7};{8}={9}",
                             "TargetZipFullFileName", targetZipFullFileName,
                             "TargetDeployToDirectory", targetDeployToDirectory,
                             "TargetProgramFullFileName", targetProgramFullFileName,
                             "TargetChangeFrom", targetChangeFrom,
                             "TargetChangeTo", targetChangeTo)

        Try
            ' Any launch failure, such as the switcher missing from that subfolder, only shows a
            ' notice; nothing is retried.
            System.Diagnostics.Process.Start(String.Format("{0}\SmartSwitcherX\SmartSwitcherX.exe", Application.StartupPath), param)

        Catch ex As Exception
            MessageBox.Show("Failed to start Smart Switcher Program. (SmartSwitcherX.exe)", "Smart Switcher", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub
    ''' <summary>
    ''' Creates the update master and detail tables through a different command type than the other
    ''' routines. Each CREATE is guarded by IF not exists, so running it again is harmless. Columns
    ''' added here never reach a database where the table already exists.
    ''' </summary>
    Public Shared Sub CreateClientSocketPOSUpdateToPOSDB()
        Dim ErrorList As New SmartAccErrMsgList
        Try
            Dim strSQL As New System.Text.StringBuilder
            strSQL.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketPOSUpdateM]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strSQL.AppendLine("BEGIN")
            strSQL.AppendLine("CREATE TABLE [dbo].[AcClientSocketPOSUpdateM]( ")
            strSQL.AppendLine("  [AcClientSocketPOSUpdateMID] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("  [AcClientSocketPOSUpdateMDesc] [nvarchar](100) NOT NULL, ")
            strSQL.AppendLine("  [AcCompanyID] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("  [DocumentDate] [datetime] NOT NULL, ")
            strSQL.AppendLine("  [IsActive] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [FTPPathTouchPOS] [nvarchar](500) NOT NULL, ")
            strSQL.AppendLine("  [FTPPathTouchFNB] [nvarchar](500) NOT NULL, ")
            strSQL.AppendLine("  [FTPPathClientSocket] [nvarchar](500) NOT NULL, ")
            strSQL.AppendLine("  [CreateBy] [nvarchar](20) NULL, ")
            strSQL.AppendLine("  [CreateDate] [datetime] NULL, ")
            strSQL.AppendLine("  [EditBy] [nvarchar](20) NULL, ")
            strSQL.AppendLine("  [EditDate] [datetime] NULL, ")
            strSQL.AppendLine("  [Stamp] [int] NOT NULL, ")
            strSQL.AppendLine("  [FTPPathClientSocketX64] [nvarchar](500) NOT NULL, ")
            ' Rows inserted without an UpdateOption get the default 'POS AND CLIENT SOCKET'.
            strSQL.AppendLine("  [UpdateOption] [nvarchar](100) NOT NULL DEFAULT 'POS AND CLIENT SOCKET', ")
            strSQL.AppendLine("  [FTPPathPOSAPI] [nvarchar](500) NOT NULL, ")
            strSQL.AppendLine(" CONSTRAINT [PK_AcClientSocketPOSUpdateM] PRIMARY KEY CLUSTERED  ")
            strSQL.AppendLine("( ")
            strSQL.AppendLine("  [AcClientSocketPOSUpdateMID] ASC ")
            strSQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ")
            strSQL.AppendLine(") ON [PRIMARY] ")
            strSQL.AppendLine("END")

            Dim cmd As SmartSQLClientCommand = New SmartSQLClientCommand(strSQL.ToString)
            cmd.ExecuteNonQueryCommand(ErrorList)


            ' Setting Length to 0 empties the builder so it can be reused, and the same command
            ' object runs the second script.
            strSQL.Length = 0
            strSQL.AppendLine("IF not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketPOSUpdateD]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            strSQL.AppendLine("BEGIN")
            ' Each detail row belongs to a master ID and names a company, location, terminal and
            ' client socket. Its columns come in per-stage groups: a ready flag, start and end
            ' times, a log or file name, and a complete flag.
            strSQL.AppendLine("CREATE TABLE [dbo].[AcClientSocketPOSUpdateD]( ")
            strSQL.AppendLine("  [AcClientSocketPOSUpdateDID] [nvarchar](40) NOT NULL, ")
            strSQL.AppendLine("  [AcClientSocketPOSUpdateMID] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("  [ItemNo] [int] NOT NULL, ")
            strSQL.AppendLine("  [ItemDisplaySeq] [numeric](18, 2) NOT NULL, ")
            strSQL.AppendLine("  [AcClientSocketID] [nvarchar](40) NOT NULL, ")
            strSQL.AppendLine("  [AcCompanyID] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("  [AcLocationID] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("  [TerminalID] [nvarchar](20) NOT NULL, ")
            strSQL.AppendLine("  [ProcessStage] [nvarchar](20) NULL, ")
            strSQL.AppendLine("  [ProcessLog] [nvarchar](max) NULL, ")
            strSQL.AppendLine("  [IsRequestUpdate] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsUpdateProcessInitiated] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsReadyForUploadProductInfoBefore] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [ProductName] [nvarchar](20) NULL, ")
            strSQL.AppendLine("  [ProductVersionBefore] [nvarchar](40) NULL, ")
            strSQL.AppendLine("  [ProductUpgradeDateBefore] [datetime] NULL, ")
            strSQL.AppendLine("  [ClientSocketVersionBefore] [nvarchar](40) NULL, ")
            strSQL.AppendLine("  [ProductCoverExpiryDate] [datetime] NULL, ")
            strSQL.AppendLine("  [ProductSerialKey] [nvarchar](40) NULL, ")
            strSQL.AppendLine("  [ProductCoverSerialKey] [nvarchar](40) NULL, ")
            strSQL.AppendLine("  [IsUploadProductInfoBeforeComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsReadyForDownloadFile] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [DownloadFileStartTime] [datetime] NULL, ")
            strSQL.AppendLine("  [DownloadFileEndTime] [datetime] NULL, ")
            strSQL.AppendLine("  [DownloadedFileName] [nvarchar](500) NULL, ")
            strSQL.AppendLine("  [DownloadFileProcessLog] [nvarchar](max) NULL, ")
            strSQL.AppendLine("  [IsDownloadFileComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsReadyForPOSToUpdate] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [POSUpdateStartTime] [datetime] NULL, ")
            strSQL.AppendLine("  [POSUpdateEndTime] [datetime] NULL, ")
            strSQL.AppendLine("  [POSUpdateProcessLog] [nvarchar](max) NULL, ")
            strSQL.AppendLine("  [IsPOSUpdateComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsReadyForUploadProductInfoAfter] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [ProductVersionAfter] [nvarchar](40) NULL, ")
            strSQL.AppendLine("  [ProductUpgradeDateAfter] [datetime] NULL, ")
            strSQL.AppendLine("  [IsUploadProductInfoAfterComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsClientSocketRequiredToUpdate] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsReadyForDownloadClientSocketFile] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [DownloadClientSocketFileStartTime] [datetime] NULL, ")
            strSQL.AppendLine("  [DownloadClientSocketFileEndTime] [datetime] NULL, ")
            strSQL.AppendLine("  [DownloadClientSocketFileName] [nvarchar](500) NULL, ")
            strSQL.AppendLine("  [DownloadClientSocketFileProcessLog] [nvarchar](max) NULL, ")
            strSQL.AppendLine("  [IsDownloadClientSocketFileComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsReadyForClientSocketToUpdate] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [ClientSocketUpdateStartTime] [datetime] NULL, ")
            strSQL.AppendLine("  [ClientSocketUpdateEndTime] [datetime] NULL, ")
            strSQL.AppendLine("  [ClientSocketVersionAfter] [nvarchar](40) NULL, ")
            strSQL.AppendLine("  [IsClientSocketUpdateComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [IsUpdateProcessComplete] [nvarchar](1) NOT NULL, ")
            strSQL.AppendLine("  [CreateBy] [nvarchar](20) NULL, ")
            strSQL.AppendLine("  [CreateDate] [datetime] NULL, ")
            strSQL.AppendLine("  [EditBy] [nvarchar](20) NULL, ")
            strSQL.AppendLine("  [EditDate] [datetime] NULL, ")
            strSQL.AppendLine("  [Stamp] [int] NOT NULL, ")
            strSQL.AppendLine("  [IsPOSAPIRequiredToUpdate] [nvarchar](1) NOT NULL DEFAULT 'N', ")
            strSQL.AppendLine("  [IsReadyForDownloadPOSAPIFile] [nvarchar](1) NOT NULL DEFAULT 'N', ")
            strSQL.AppendLine("  [DownloadPOSAPIFileStartTime] DATETIME NULL, ")
            strSQL.AppendLine("  [DownloadPOSAPIFileEndTime] DATETIME NULL, ")
            strSQL.AppendLine("  [DownloadPOSAPIFileName] [nvarchar](500) NULL, ")
            strSQL.AppendLine("  [DownloadPOSAPIFileProcessLog] [nvarchar](MAX)  NULL, ")
            strSQL.AppendLine("  [IsDownloadPOSAPIFileComplete] [nvarchar](1) NOT NULL DEFAULT 'N', ")
            strSQL.AppendLine("  [IsReadyForPOSAPIToUpdate] [nvarchar](1) NOT NULL DEFAULT 'N', ")
            strSQL.AppendLine("  [POSAPIUpdateStartTime] DATETIME NULL, ")
            strSQL.AppendLine("  [POSAPIUpdateEndTime] DATETIME NULL, ")
            ' These two version columns are NOT NULL with no default, so every insert must supply
            ' them. The POS API flag columns around them default to 'N'.
            strSQL.AppendLine("  [POSAPIVersionAfter] [nvarchar](40) NOT NULL, ")
            strSQL.AppendLine("  [POSAPIVersionBefore] [nvarchar](40) NOT NULL, ")
            strSQL.AppendLine("  [IsPOSAPIUpdateComplete] [nvarchar](1) NOT NULL DEFAULT 'N', ")
            strSQL.AppendLine(" CONSTRAINT [PK_AcClientSocketPOSUpdateD] PRIMARY KEY CLUSTERED  ")
            strSQL.AppendLine("( ")
            strSQL.AppendLine("  [AcClientSocketPOSUpdateDID] ASC ")
            strSQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ")
            strSQL.AppendLine(") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY] ")
            strSQL.AppendLine("END")

            cmd.SQL = strSQL.ToString
            cmd.ExecuteNonQueryCommand(ErrorList)

        Catch ex As Exception
            ' Shows the full exception, including its stack text, for either CREATE.
            MessageBox.Show($"Failed to execute CreateClientSocketPOSUpdateToDB.{vbCrLf}{vbCrLf}{ex}", "Error on CreateSmartUpdaterTableToDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
