' Downloads promotion data from HQ and applies it to the local POS database.
' SyncPromotionDeltaEngine.RunFamily has HQ run one set's delta procedure and compress the result
' into a zip, then downloads and extracts it and reads the XML into a DataSet. It stages the
' manifest and each table through StageTable, then builds one transaction script: deletes in
' reverse set order, then inserts whose column lists come from BuildInsertColumnList. Errors
' collect in the shared eRscMaster list, and an entry at any checkpoint stops the set before
' anything is applied. SyncPromotionPriority is a separate sync that fetches mode and interval
' rows, sets the mode flags, clears the company's local interval cache and imports each interval
' row.
Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Server
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.IO
Imports UltimateFileSystemLib
Imports UltimateZipLib
Imports DevExpress.XtraLayout.Helpers
Imports Atp.Ftp
Imports UltimateFileSystem
Imports DevExpress.XtraEditors

''' <summary>
''' One table inside an M4 promotion set. Either linked directly to the manifest via PlanIDColumn
''' (plan ID columns), or via ParentTable + ParentLinkColumn + ParentPlanIDColumn joined through a
''' parent table that is itself manifest-driven inside the same set.
''' </summary>
Public Class SyncFamilyTable

    ''' <summary>
    ''' POS table that receives the rows; its staging table is named STAGING_PREFIX followed by this
    ''' name.
    ''' </summary>
    Public Property TargetTable As String
    ''' <summary>
    ''' Column on the target table that is matched against the manifest's first column. An empty
    ''' value marks the table as parent-linked.
    ''' </summary>
    Public Property PlanIDColumn As String
    ''' <summary>
    ''' Only set by the parent-linked constructor.
    ''' </summary>
    Public Property ParentTable As String
    Public Property ParentLinkColumn As String
    Public Property ParentPlanIDColumn As String

    ''' <summary>
    ''' Direct link: target rows are matched to the manifest by their own plan ID column.
    ''' </summary>
    Public Sub New(ByVal paramTargetTable As String, ByVal paramPlanIDColumn As String)
        TargetTable = paramTargetTable
        PlanIDColumn = paramPlanIDColumn
    End Sub

    ''' <summary>
    ''' Parent link: PlanIDColumn is forced empty, which is what makes IsParentLinked return True.
    ''' </summary>
    Public Sub New(ByVal paramTargetTable As String, ByVal paramParentTable As String, _
                   ByVal paramParentLinkColumn As String, ByVal paramParentPlanIDColumn As String)
        TargetTable = paramTargetTable
        PlanIDColumn = String.Empty
        ParentTable = paramParentTable
        ParentLinkColumn = paramParentLinkColumn
        ParentPlanIDColumn = paramParentPlanIDColumn
    End Sub

    ''' <summary>
    ''' Derived only from PlanIDColumn. The first constructor given an empty or Nothing column would
    ''' also count as parent-linked.
    ''' </summary>
    Public ReadOnly Property IsParentLinked As Boolean
        Get
            Return String.IsNullOrEmpty(PlanIDColumn)
        End Get
    End Property

End Class

''' <summary>
''' One complete M4 promotion set. All tables shipped by the HQ delta retrieve proc form a single
''' set and are applied in one atomic transaction (all or nothing). Each set has its own
''' download/apply pipeline, own progress bar, and own success/failure state.
''' </summary>
Public Class SyncFamilyDefinition

    ''' <summary>
    ''' Used in the zip file name, the log label and the manifest staging table name.
    ''' </summary>
    Public Property FamilyKey As String
    ''' <summary>
    ''' Inserted after "dbo." in the Exec statement, so it must name a procedure in the dbo schema.
    ''' </summary>
    Public Property DeltaProcName As String
    ''' <summary>
    ''' Order matters: result set i+1 is read as Tables(i), deletes run from last to first and
    ''' inserts from first to last, so a parent must come before its children.
    ''' </summary>
    Public Property Tables As List(Of SyncFamilyTable)

    ''' <summary>
    ''' Tables starts empty and is filled by the caller.
    ''' </summary>
    Public Sub New(ByVal paramFamilyKey As String, ByVal paramDeltaProcName As String)
        Tables = New List(Of SyncFamilyTable)
        FamilyKey = paramFamilyKey
        DeltaProcName = paramDeltaProcName
    End Sub

End Class

''' <summary>
''' The shared promotion delta download engine. Runs the per-family
''' download -> stage -> single-transaction apply pipeline.
''' </summary>
Public Class SyncPromotionDeltaEngine

    ''' <summary>
    ''' The manifest staging table uses the same prefix followed by "Manifest_" and the family key.
    ''' </summary>
    Private Const STAGING_PREFIX As String = "iCenterM4_"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' eRscMaster is the shared error list. The checkpoints test its total count, so an entry
    ''' already present on entry stops the pipeline after the manifest is staged.
    ''' </summary>
    Public Sub RunFamily(ByVal paramFamily As SyncFamilyDefinition, _
                         ByVal paramLocationID As String, _
                         ByVal paramDateFrom As Date, _
                         ByVal paramDateTo As Date, _
                         ByVal paramLastSyncDate As Date?, _
                         ByVal paramLastWindowDateTo As Date?, _
                         ByVal paramIsDownloadAll As Boolean, _
                         ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, _
                         ByRef eRscMaster As SmartAccErrMsgList)
        ' The Guid keeps concurrent and repeated runs from sharing a name. The same base name is
        ' used for the downloaded .zip, the extracted .xml and the HQ-side RemoveFile.
        Dim ZipFileName As String = String.Format("PromotionM4-{0}-{1}", paramFamily.FamilyKey, Guid.NewGuid.ToString)
        ' Local working folder under the application directory, created on demand below.
        Dim ZipFilePath As String = My.Application.Info.DirectoryPath & "\Download\"
        Dim familyLabel As String = String.Format("Promotion {0} Delta", paramFamily.FamilyKey)

        ' Example with 4 tables: the maximum is 7; positions 1 and 2 mark the download and read
        ' steps, 3 to 6 mark each staged table, and the position is set to 7 after a successful
        ' apply.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        'total steps: zip + unzip + apply + one staging step per table in the set
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 3 + paramFamily.Tables.Count)
        ' Exceptions become entries in eRscMaster instead of propagating. The Finally block cleans
        ' up files on every exit path, including the early Exit Sub calls.
        Try

            Dim command As SmartCommand
            ' With a LastSyncDate, the fourth argument carries it and the fifth is either the
            ' window date or a literal NULL. Without one, both are NULL, which this code logs as a
            ' full run.
            If paramLastSyncDate.HasValue Then
                command = New SmartCommand(String.Format("Exec dbo.{0} @AcLocationID#s, @DateStart#d, @DateEnd#d, @LastSyncDate#t, {1} ", paramFamily.DeltaProcName, If(paramLastWindowDateTo.HasValue, "@LastWindowDateTo#t", "NULL")))
                command.SetParameter("AcLocationID", paramLocationID)
                command.SetParameter("DateStart", paramDateFrom)
                command.SetParameter("DateEnd", paramDateTo)
                command.SetParameter("LastSyncDate", paramLastSyncDate.Value)
                If paramLastWindowDateTo.HasValue Then
                    command.SetParameter("LastWindowDateTo", paramLastWindowDateTo.Value)
                End If
            Else
                command = New SmartCommand(String.Format("Exec dbo.{0} @AcLocationID#s, @DateStart#d, @DateEnd#d, NULL, NULL ", paramFamily.DeltaProcName))
                command.SetParameter("AcLocationID", paramLocationID)
                command.SetParameter("DateStart", paramDateFrom)
                command.SetParameter("DateEnd", paramDateTo)
            End If

            ' The delta or full label depends only on whether LastSyncDate has a value.
            SmartFileLogger.Instance().WriteToLog(String.Format("Start ({0})", If(paramLastSyncDate.HasValue, "delta", "full")), familyLabel, String.Empty, String.Empty)

            ' zip, download and extract
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 1)
            ' Lets the form repaint between the long blocking steps.
            Application.DoEvents()

            ' GenerateScript turns the parameterised command into literal SQL. The connection
            ' string is rewritten from the "MSSQL.NET?Server=" form into Data Source, Initial
            ' Catalog and User ID keywords. The output is then fetched by DownloadFile under the
            ' same base name plus ".zip".
            SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(command.GenerateScript(command.SQL, False), ZipFileName, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

            If Not Directory.Exists(ZipFilePath) Then
                Directory.CreateDirectory(ZipFilePath)
            End If
            ' A Nothing result is reported as an HQ-side miss, and the set is abandoned before any
            ' staging.
            Dim bin As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(ZipFileName & ".zip")
            If bin Is Nothing Then
                eRscMaster.Add(String.Format("{0}: HQ produced no download file.", familyLabel))
                Exit Sub
            Else
                ' FileMode.Create overwrites any leftover file with the same name.
                Using fstrm As New FileStream(ZipFilePath & ZipFileName & ".zip", FileMode.Create, FileAccess.Write)
                    bin.SaveToStream(fstrm)
                    fstrm.Flush()
                    fstrm.Close()
                End Using
            End If

            ' Only *.xml entries are extracted, with overwrite. The read below expects the entry
            ' to be named after ZipFileName with an ".xml" extension.
            Using ZipFS As New ComponentSoft.Compression.Zip(ZipFilePath & ZipFileName & ".zip")
                Dim TransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Ignore, True)
                ZipFS.ExtractAll(ZipFilePath, TransferOptions)
                ZipFS.Close()
            End Using

            ' read the result sets: table 0 = manifest, tables 1..N = the promotion tables, in family order
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 2)
            Application.DoEvents()

            Using xmlDS As New DataSet
                xmlDS.ReadXml(ZipFilePath & ZipFileName & ".xml")
                ' Example: a set of 4 tables needs 5 result sets (the manifest plus 4). Any other
                ' count aborts before staging, so the POS tables are untouched.
                If xmlDS.Tables.Count <> 1 + paramFamily.Tables.Count Then
                    eRscMaster.Add(String.Format("{0}: expected {1} result sets, HQ returned {2} - HQ and agent are on different M4 versions; not applying.", familyLabel, 1 + paramFamily.Tables.Count, xmlDS.Tables.Count))
                    Exit Sub
                End If

                ' The manifest's first column is its plan ID column for every join below. The
                ' manifest must also carry an IsChanged column, which the deletes and the final
                ' log both read.
                Dim manifestData As DataTable = xmlDS.Tables(0)
                Dim stagingManifest As String = "iCenterM4_Manifest_" & paramFamily.FamilyKey
                Dim manifestPlanIDcol As String = manifestData.Columns(0).ColumnName

                ' stage the manifest as its own real table
                Me.StageTable(manifestData, stagingManifest, eRscMaster)
                ' A staging failure stops the run before the apply script is built, so only
                ' staging tables have been touched.
                If eRscMaster.Count > 0 Then
                    Exit Sub
                End If

                ' stage every promotion table in this set
                For i As Integer = 0 To paramFamily.Tables.Count - 1
                    ' Result set i+1 goes to the staging table named after Tables(i).TargetTable,
                    ' for example "iCenterM4_" plus the target name.
                    Me.StageTable(xmlDS.Tables(i + 1), STAGING_PREFIX & paramFamily.Tables(i).TargetTable, eRscMaster)
                    If eRscMaster.Count > 0 Then
                        Exit Sub
                    End If
                    ' Position is 3+i after staging table i, so the last table reaches 2 plus the
                    ' table count.
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 2 + i + 1)
                    Application.DoEvents()
                Next

                ' apply: the whole set in one atomic transaction. Deletes run in reverse set order
                ' (children first, against the still-current header), then the re-import runs in
                ' set order. A download-all truncates everything instead of deleting by manifest,
                ' so drift from ghost rows gets cleaned out.
                Dim applyScript As New System.Text.StringBuilder
                ' XACT_ABORT makes any runtime error abort and roll back the open transaction,
                ' which is what the rollback message below relies on.
                applyScript.AppendLine("SET NOCOUNT ON")
                applyScript.AppendLine("SET XACT_ABORT ON")
                applyScript.AppendLine("BEGIN TRAN")
                ' Runs from the last table to the first, so a child's delete still sees its
                ' parent's current rows.
                For i As Integer = paramFamily.Tables.Count - 1 To 0 Step -1
                    Dim famTable As SyncFamilyTable = paramFamily.Tables(i)
                    If paramIsDownloadAll Then
                        ' Download-all clears each target table in reverse set order before the
                        ' re-import.
                        applyScript.AppendLine(String.Format("TRUNCATE TABLE [{0}]", famTable.TargetTable))
                    ElseIf famTable.IsParentLinked Then
                        ' child rows under a manifest PlanID inside this set, plus rows whose parent
                        ' was deleted/re-synced. NULL-safe, so rows already orphaned by the legacy
                        ' header-only delta (old client upgraded through a set) get swept out here.
                        applyScript.AppendLine(String.Format("DELETE t FROM [{0}] t LEFT JOIN [{1}] p ON p.[{2}] = t.[{2}] LEFT JOIN [{3}] m ON m.[{4}] = p.[{5}] WHERE p.[{2}] IS NULL OR m.[{4}] IS NULL OR m.IsChanged = 'Y'", famTable.TargetTable, famTable.ParentTable, famTable.ParentLinkColumn, stagingManifest, manifestPlanIDcol, famTable.ParentPlanIDColumn))
                    Else
                        ' A target row is kept only if its plan ID matches a manifest row whose
                        ' IsChanged is not 'Y'. Example: plan P1 with 'N' is kept, P1 with 'Y' is
                        ' deleted, and a row with plan P9 absent from the manifest is deleted. A
                        ' NULL IsChanged also keeps the row.
                        applyScript.AppendLine(String.Format("DELETE t FROM [{0}] t LEFT JOIN [{1}] m ON m.[{2}] = t.[{3}] WHERE m.[{2}] IS NULL OR m.IsChanged = 'Y'", famTable.TargetTable, stagingManifest, manifestPlanIDcol, famTable.PlanIDColumn))
                    End If
                Next
                ' Every staged row is inserted whatever its IsChanged value. The deletes above
                ' decide which existing rows make way.
                For i As Integer = 0 To paramFamily.Tables.Count - 1
                    Dim famTable As SyncFamilyTable = paramFamily.Tables(i)
                    ' Column lists are built before anything runs. An error here exits while the
                    ' script is still only text, so nothing is applied.
                    Dim applyColumns As String = Me.BuildInsertColumnList(famTable.TargetTable, xmlDS.Tables(i + 1), eRscMaster)
                    If eRscMaster.Count > 0 Then
                        Exit Sub
                    End If
                    ' The same list is used on both sides, so the columns line up by position.
                    ' Columns only on the target take their default or NULL, and staged-only
                    ' columns are dropped.
                    applyScript.AppendLine(String.Format("INSERT INTO [{0}] ({1}) SELECT {1} FROM [{2}]", famTable.TargetTable, applyColumns, STAGING_PREFIX & famTable.TargetTable))
                Next
                applyScript.AppendLine("COMMIT")

                ' Separate error list so the failure can be wrapped with the set label.
                Dim applyErr As New SmartAccErrMsgList
                Dim applyCmd As New SmartSQLClientCommand(applyScript.ToString)
                applyCmd.ExecuteNonQueryCommandAsync(applyErr)

                If applyErr.Count > 0 Then
                    ' the batch rolls back on error, so the pos DB is back at the pre sync state
                    eRscMaster.Add(String.Format("{0}: apply failed (POS DB rolled back). {1}", familyLabel, applyErr.Text))
                    Exit Sub
                End If

                ' Logs the manifest size, the count of rows with IsChanged = 'Y' and the zip size.
                ' GetFileSize returns 0 if the zip cannot be read.
                SmartFileLogger.Instance().WriteToLog(String.Format("End ({0} plans in manifest, {1} changed, {2} bytes zipped)", manifestData.Rows.Count, manifestData.Select("IsChanged = 'Y'").Length, Me.GetFileSize(ZipFilePath & ZipFileName & ".zip")), familyLabel, String.Empty, String.Empty)
            End Using

            ' Reached only on the success path, so a failed set leaves the bar at its last step.
            If pbarMaster IsNot Nothing Then
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End If

        Catch ex As System.Exception
            ' ex.ToString includes the stack trace in the error text.
            eRscMaster.Add(String.Format("{0}: {1}", familyLabel, ex.ToString))
        Finally
            ' Local files are removed whether the run succeeded, failed or exited early.
            If File.Exists(ZipFilePath & ZipFileName & ".zip") Then
                File.Delete(ZipFilePath & ZipFileName & ".zip")
            End If
            If File.Exists(ZipFilePath & ZipFileName & ".xml") Then
                File.Delete(ZipFilePath & ZipFileName & ".xml")
            End If
            Try
                ' A failed HQ-side removal is only logged, so it never adds an error to a set that
                ' otherwise succeeded.
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(ZipFileName & ".zip")
            Catch ex As System.Exception
                SmartFileLogger.Instance().WriteToLog(String.Format("RemoveFile {0}.zip failed: {1}", ZipFileName, ex.Message), familyLabel, String.Empty, String.Empty)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Create the staging table for one data set and bulk-load its contents. Columns are all
    ''' nullable so staging never rejects a row the apply step would accept.
    ''' </summary>
    Private Sub StageTable(ByVal paramData As DataTable, ByVal paramStagingName As String, ByRef eRscMaster As SmartAccErrMsgList)
        Dim sbCreate As New System.Text.StringBuilder
        ' Dropping and recreating replaces any staging table left by an earlier run, so old rows
        ' never reach the apply step.
        sbCreate.AppendLine(String.Format("IF OBJECT_ID('{0}') IS NOT NULL DROP TABLE [{0}]", paramStagingName))
        sbCreate.Append(String.Format("CREATE TABLE [{0}] (", paramStagingName))
        For j As Integer = 0 To paramData.Columns.Count - 1
            If j > 0 Then
                sbCreate.Append(", ")
            End If
            ' Closing brackets in column names are doubled so names stay valid inside [ ]. The SQL
            ' type comes from MapSqlType.
            sbCreate.Append(String.Format("[{0}] {1} NULL", paramData.Columns(j).ColumnName.Replace("]", "]]"), Me.MapSqlType(paramData.Columns(j).DataType)))
        Next
        sbCreate.AppendLine(")")

        ' Kept separate so the failure message can be prefixed with the staging table name.
        Dim tmpeRsc As New SmartAccErrMsgList
        Dim createCmd As New SmartSQLClientCommand(sbCreate.ToString)
        createCmd.ExecuteNonQueryCommandAsync(tmpeRsc)
        If tmpeRsc.Count > 0 Then
            eRscMaster.Add(String.Format("Staging {0}: {1}", paramStagingName, tmpeRsc.Text))
            Exit Sub
        End If

        ' zero or more rows both work with the bulk copy
        Try
            ' Uses the SmartSQLClient connection string with a timeout of 18000 seconds (5 hours).
            ' The staging table was created with the DataTable's columns in the same order.
            Using bulkcopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
            bulkcopy.BulkCopyTimeout = 18000
            bulkcopy.DestinationTableName = paramStagingName
            SmartSQLClient.Instance.BulkCopyWriteToServer(bulkcopy, paramData)
            bulkcopy.Close()
            End Using
        Catch ex As System.Exception
            ' Only ex.Message is kept, and the caller's checkpoint stops the set.
            eRscMaster.Add(String.Format("Staging {0} bulk copy: {1}", paramStagingName, ex.Message))
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Builds the INSERT column list for a promotion table apply: the staged column names that
    ''' also exist on the POS table, so a newer schema never breaks an older client.
    ''' </summary>
    Private Function BuildInsertColumnList(ByVal paramTargetTable As String, ByVal paramStaged As DataTable, ByRef eRscMaster As SmartAccErrMsgList) As String
        ' Reads the target's column names from sys.columns. If the table does not exist, OBJECT_ID
        ' returns NULL and zero rows come back, which is reported as an error with an empty
        ' result.
        Dim tmpeRsc As New SmartAccErrMsgList
        Dim colCmd As New SmartSQLClientCommand(String.Format("SELECT name FROM sys.columns WHERE object_id = OBJECT_ID('{0}')", paramTargetTable))
        Dim localCols As DataTable = colCmd.ExecuteDataTable(tmpeRsc)
        If tmpeRsc.Count > 0 OrElse localCols Is Nothing OrElse localCols.Rows.Count = 0 Then
            eRscMaster.Add(String.Format("Apply {0}: cannot read local columns. {1}", paramTargetTable, tmpeRsc.Text))
            Return String.Empty
        End If

        ' Matching ignores case, so a staged "PlanID" matches a local "planid". The staged
        ' spelling is what gets emitted.
        Dim localColSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each dr As DataRow In localCols.Rows
            localColSet.Add(dr("name").ToString)
        Next

        Dim sb As New System.Text.StringBuilder
        ' The list follows the staged DataTable's column order and includes only names present on
        ' both sides.
        For Each stagedCol As DataColumn In paramStaged.Columns
            If localColSet.Contains(stagedCol.ColumnName) Then
                If sb.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(String.Format("[{0}]", stagedCol.ColumnName.Replace("]", "]]")))
            End If
        Next
        ' An empty overlap adds an error and still returns an empty string, so the caller's
        ' checkpoint aborts the set.
        If sb.Length = 0 Then
            eRscMaster.Add(String.Format("Apply {0}: no column overlap between staging and the POS table.", paramTargetTable))
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Map a .NET column type (as materialized by DataSet.ReadXml) to a SQL Server column type.
    ''' NVARCHAR(MAX) for anything not positively identified - flexible, cannot truncate.
    ''' </summary>
    Private Function MapSqlType(ByVal paramType As Type) As String
        ' Examples: Int16 and Byte become INT, Double and Single become DECIMAL(28, 8) (digits
        ' past eight decimals are rounded), and String, Guid or any unlisted type becomes
        ' NVARCHAR(MAX).
        If paramType Is GetType(DateTime) Then
            Return "DATETIME"
        ElseIf paramType Is GetType(Integer) OrElse paramType Is GetType(Int16) OrElse paramType Is GetType(Byte) Then
            Return "INT"
        ElseIf paramType Is GetType(Int64) Then
            Return "BIGINT"
        ElseIf paramType Is GetType(Decimal) OrElse paramType Is GetType(Double) OrElse paramType Is GetType(Single) Then
            Return "DECIMAL(28, 8)"
        ElseIf paramType Is GetType(Boolean) Then
            Return "BIT"
        ElseIf paramType Is GetType(Byte()) Then
            Return "VARBINARY(MAX)"
        Else
            Return "NVARCHAR(MAX)"
        End If
    End Function

    ''' <summary>
    ''' Returns 0 when the file is missing or any error occurs; used only for the log line.
    ''' </summary>
    Private Function GetFileSize(ByVal paramPath As String) As Long
        Try
            If File.Exists(paramPath) Then
                Return New FileInfo(paramPath).Length
            End If
        Catch ex As System.Exception
        End Try
        Return 0
    End Function

    ' WinForms controls are not thread safe
    Private Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramPosition As Integer)
        ' A Nothing bar is ignored, so the engine can run without a progress bar. Invoke blocks
        ' until the UI thread has set the value.
        If param_pbarMaster IsNot Nothing Then
            If param_pbarMaster.InvokeRequired Then
                param_pbarMaster.Invoke(New MethodInvoker(Sub()
                                                              param_pbarMaster.Position = paramPosition
                                                          End Sub))
            Else
                param_pbarMaster.Position = paramPosition
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the position setter, applied to Properties.Maximum.
    ''' </summary>
    Private Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramMaximum As Integer)
        If param_pbarMaster IsNot Nothing Then
            If param_pbarMaster.InvokeRequired Then
                param_pbarMaster.Invoke(New MethodInvoker(Sub()
                                                              param_pbarMaster.Properties.Maximum = paramMaximum
                                                          End Sub))
            Else
                param_pbarMaster.Properties.Maximum = paramMaximum
            End If
        End If
    End Sub

End Class


''' <summary>
''' Promotion priority sync, built on SmartSync. The constructor stores the download-all choice in
''' the inherited IsFreshDownloadAll.
''' </summary>
Public Class SyncPromotionPriority
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.New()
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' MasterForm Sync Function
    ''' </summary>
    Public Sub SynchronizeData(ByVal progressBar As DevExpress.XtraEditors.ProgressBarControl,
                               ByVal statusLabel As DevExpress.XtraEditors.LabelControl,
                               ByRef eRscMaster As SmartAccErrMsgList)

        ' The company ID comes from the POS upload counter and scopes both the HQ download and the
        ' local cache truncate.
        Dim companyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload()
        Dim locationID As String = SmartSQLClient.Instance.GetPOSCounterDownload()

        Try
            Dim modeRows As DataTable = Nothing
            Dim resolvedRows As DataTable = Nothing
            ' Fills both tables by reference. Either one stays Nothing when HQ returns fewer
            ' result sets.
            DownloadFromHQ(companyID, modeRows, resolvedRows, eRscMaster)

            ' With no interval result set the total is 0, so the bar maximum is set to 0.
            Dim totalRows As Integer = If(resolvedRows Is Nothing, 0, resolvedRows.Rows.Count)
            ' Mode flags are applied before the cache is cleared and the intervals are imported.
            ' No step checks eRscMaster, so each one runs even after an earlier error.
            Me.ApplyModeFlag(modeRows, eRscMaster)

            ' Skipped when the download returned no interval result set, so the company's
            ' existing interval cache is kept.
            If resolvedRows IsNot Nothing Then
                ' Clearing first means the cache ends up holding only the intervals imported
                ' below.
                Me.TruncatePosCache(companyID, eRscMaster)
            End If

            If progressBar IsNot Nothing Then
                ' Example: 25 interval rows give a maximum of 25, and the position moves from 1 to
                ' 25 as rows import.
                Me.InvokeIfRequired_pbarMaster_SetMaximum(progressBar, totalRows)
                Me.InvokeIfRequired_pbarMaster_SetPosition(progressBar, 0)
            End If

            Dim done As Integer = 0
            If resolvedRows IsNot Nothing Then
                For Each drPair As DataRow In resolvedRows.Rows
                    ' One Exec per row. A failed row adds to eRscMaster and the loop moves on.
                    Me.ImportInterval(drPair, eRscMaster)
                    done += 1
                    If progressBar IsNot Nothing Then
                        Me.InvokeIfRequired_pbarMaster_SetPosition(progressBar, done)
                    End If
                Next
            End If

        Catch ex As Exception
            ' Rethrows the same exception with its stack intact, so exceptions such as a failed
            ' Priority conversion reach the caller.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Clears the local interval cache for a single company only.
    ''' </summary>
    Private Sub TruncatePosCache(ByVal companyID As String, ByRef eRscMaster As SmartAccErrMsgList)
        Dim strSQL As String = "EXEC dbo.pfSyncAcPromotionPriorityTruncateLocal @AcCompanyID#s"
        Dim sqlClientCommand As SmartSQLClientCommand = New SmartSQLClientCommand(strSQL)
        sqlClientCommand.SetParameter("AcCompanyID", companyID)
        sqlClientCommand.ExecuteNonQueryCommandAsync(eRscMaster)
    End Sub

    Private Sub DownloadFromHQ(ByVal companyID As String,
                               ByRef modeRows As DataTable,
                               ByRef resolvedRows As DataTable,
                               ByRef eRscMaster As SmartAccErrMsgList)
        ' Result set 0 holds mode rows and result set 1 holds resolved interval rows. Any further
        ' sets are ignored.
        Dim strSQL As String = "EXEC dbo.pfSyncAcPromotionPriorityDownload @AcCompanyID#s"
        Dim smartCommand As SmartCommand = New SmartCommand(strSQL)
        smartCommand.SetParameter("AcCompanyID", companyID)

        Dim E As New SmartAccErrMsgList
        ' Execution errors go straight into the caller's list. A Nothing DataSet leaves both ByRef
        ' tables unchanged.
        Dim ds As DataSet = smartCommand.ExecuteDataSet(eRscMaster)

        If ds IsNot Nothing AndAlso ds.Tables.Count >= 1 Then modeRows = ds.Tables(0)
        If ds IsNot Nothing AndAlso ds.Tables.Count >= 2 Then resolvedRows = ds.Tables(1)
    End Sub

    Private Sub ApplyModeFlag(ByVal modeRows As DataTable,
                              ByRef eRscMaster As SmartAccErrMsgList)
        ' Nothing or an empty table means no mode change is applied.
        If modeRows Is Nothing OrElse modeRows.Rows.Count = 0 Then Return

        ' Each row supplies its own AcCompanyID, so one download can set modes for several
        ' companies.
        For Each drMode As DataRow In modeRows.Rows
            Dim strSQL As String = "EXEC dbo.pfSyncAcPromotionPrioritySetMode @AcCompanyID#s, @Mode#s"
            Dim sqlClientCommand As SmartSQLClientCommand = New SmartSQLClientCommand(strSQL)
            sqlClientCommand.SetParameter("AcCompanyID", drMode("AcCompanyID").ToString)
            sqlClientCommand.SetParameter("Mode", drMode("PromotionPriorityMode").ToString)
            sqlClientCommand.ExecuteNonQueryCommandAsync(eRscMaster)
        Next
    End Sub

    ''' <summary>
    ''' One interval row maps to one import call, with the row's columns passed through as
    ''' parameters.
    ''' </summary>
    Private Sub ImportInterval(ByVal r As DataRow,
                               ByRef eRscMaster As SmartAccErrMsgList)

        Dim strSQL As String = "EXEC dbo.pfSyncAcPromotionPriorityImport " &
  "  @AcCompanyID#s, @PromotionType#s, @PromotionPlanID#s, @PriorityKind#s, " &
  "  @AcLocationID#s, @DateFrom#d, @DateTo#d, @Priority#i"

        Dim sqlClientCommand As SmartSQLClientCommand = New SmartSQLClientCommand(strSQL)
        sqlClientCommand.SetParameter("AcCompanyID", r("AcCompanyID"))
        sqlClientCommand.SetParameter("PromotionType", r("PromotionType"))
        sqlClientCommand.SetParameter("PromotionPlanID", r("PromotionPlanID"))
        sqlClientCommand.SetParameter("PriorityKind", r("PriorityKind"))
        ' A NULL location is sent as an empty string rather than NULL.
        sqlClientCommand.SetParameter("AcLocationID", If(IsDBNull(r("AcLocationID")), String.Empty, r("AcLocationID")))
        sqlClientCommand.SetParameter("DateFrom", r("DateFrom"))
        sqlClientCommand.SetParameter("DateTo", r("DateTo"))
        ' Priority must not be NULL: CInt of DBNull throws, and SynchronizeData rethrows the
        ' exception.
        sqlClientCommand.SetParameter("Priority", CInt(r("Priority")))
        sqlClientCommand.ExecuteNonQueryCommandAsync(eRscMaster)
    End Sub
End Class
