' Pulls POS user accounts from the server side into the POS database and then rebuilds the local
' user list from a compressed snapshot. The steps run in order: push password changes for users
' that already exist, upsert users that don't exist yet along with their module rows, download the
' full user set as a zipped XML file, upsert every downloaded user, replace their SysModuleUser
' rows, and delete users absent from the download. Every step adds failures to the caller's error
' list instead of throwing, and most steps run only while that list is still empty. The
' password-complexity setting and the log write run last, whatever happened before.
Option Strict Off
Option Explicit On


Imports RemObjects.SDK
Imports ComponentSoft.Compression
Imports ComponentSoft.IO
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

Public Class SyncPOSUser
    Inherits SmartSync

    ''' <summary>
    ''' Holds the download ID shared by the download, extract, read and cleanup steps. This initial
    ''' value is replaced before first use.
    ''' </summary>
    Private FTargetDownloadFileID As String = String.Format("POSUser-{0}", Guid.NewGuid.ToString)
    ''' <summary>
    ''' Must end with a backslash because later paths are built by plain concatenation, for example
    ''' the directory plus "ID.zip".
    ''' </summary>
    Private FTargetDownloadDirectory As String = $"{My.Application.Info.DirectoryPath}\Download\"

    ''' <summary>
    ''' Only stores the flag in IsFreshDownloadAll. Nothing else here reads it.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Reports failures by appending to eRscMaster rather than returning a value. A non-empty list
    ''' therefore stops later phases and changes the closing log entry. pbarMaster is reset and
    ''' reused as the progress bar for each phase.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS User Download ({SyncProcessBatchID})", "", "")

        ' Location ID for this counter, passed to both the per-user upsert and the full-snapshot
        ' select.
        Dim POSCounterLocationID = SmartSQLClient.Instance.GetPOSCounterUpload

        Dim SQLClientCommand1 As SmartSQLClientCommand

        SQLClientCommand1 = New SmartSQLClientCommand("Exec pfSyncAcPersonalSelect")
        ' dtServerData is the working list of candidate users. After the loop below it holds only
        ' the codes with no AcPersonal match.
        dtServerData = SQLClientCommand1.ExecuteDataTable(eRscMaster)

        Dim strExecSP As New Text.StringBuilder

        ' For each candidate, looks up its AcPersonal row. A user who is found gets at most a
        ' password update and is then marked for removal from the candidate list.
        For Each dr As DataRow In dtServerData.Rows
            Dim SmartCommand As New SmartCommand("SELECT Password FROM AcPersonal WHERE Code=@Code#s")
            SmartCommand.SetParameter("Code", dr("Code").ToString)
            Dim dtrecord = SmartCommand.ExecuteDataTable(eRscMaster)
            If dtrecord.Rows.Count > 0 Then
                ' Writes only on mismatch. For example, a stored "abc" against an FNBPassword of
                ' "abd" triggers the UPDATE, while equal text skips it. The row is dropped either
                ' way.
                If Not (dtrecord.Rows(0).Item(0).ToString = dr("FNBPassword").ToString) Then
                    Dim UpdateSQLCommand As New SmartCommand("UPDATE AcPersonal SET Password=@Password#s,EditBy=@EditBy#s,EditDate=GETDATE() WHERE Code=@Code#s")
                    UpdateSQLCommand.SetParameter("Password", dr("FNBPassword").ToString)
                    UpdateSQLCommand.SetParameter("Code", dr("Code").ToString)
                    UpdateSQLCommand.SetParameter("EditBy", dr("EditBy").ToString)
                    UpdateSQLCommand.ExecuteNonQueryCommand(eRscMaster)
                End If
                dr.Delete()
            End If
        Next
        ' Deleted rows are removed from the table here, so the loops below see only the users not
        ' found above.
        dtServerData.AcceptChanges()

        ' All download and rebuild work is skipped if any earlier command reported an error.
        If eRscMaster.Count = 0 Then

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum is the count of new users, so the bar advances one step per row.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim UpsertSQLClientCommand1 As SmartCommand
            Dim strUpsert As String

            For Each dr As DataRow In dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                strUpsert = "Exec pfSyncAcPersonalAddNewUpdateExists @AcLocationID#s, @Code#s, @Name#s, @Password#s, @IsSupervisor#s, @IsSystemUser#s, @MaxDiscPercD#n, @Active#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n, @AcPOSSysModuleButtonVisibilityTemplateMID#s"
                ' Versions are compared as strings, character by character. "2021.2 Build 0010"
                ' passes the first test because '1' is greater than '0' at the first differing
                ' position. When both tests pass, three extra login-method parameters are added to
                ' the call.
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    strUpsert = "Exec pfSyncAcPersonalAddNewUpdateExists @AcLocationID#s, @Code#s, @Name#s, @Password#s, @IsSupervisor#s, @IsSystemUser#s, @MaxDiscPercD#n, @Active#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n, @AcPOSSysModuleButtonVisibilityTemplateMID#s, @CanPassword#s, @CanMSR#s, @CanFingerPrint#s"
                End If
                UpsertSQLClientCommand1 = New SmartCommand(strUpsert)
                With UpsertSQLClientCommand1
                    .SetParameter("AcLocationID", POSCounterLocationID)
                    .SetParameter("Code", dr("Code").ToString)
                    .SetParameter("Name", dr("Name").ToString)
                    .SetParameter("Password", dr("FNBPassword").ToString)
                    .SetParameter("IsSupervisor", dr("IsSupervisor").ToString)
                    .SetParameter("IsSystemUser", dr("IsSystemUser").ToString)
                    .SetParameter("MaxDiscPercD", dr("MaxDiscPercD").ToString)
                    .SetParameter("Active", dr("Active").ToString)
                    .SetParameter("CreateBy", dr("CreateBy").ToString)
                    .SetParameter("CreateDate", dr("CreateDate").ToString)
                    .SetParameter("EditBy", dr("EditBy").ToString)
                    .SetParameter("EditDate", dr("EditDate").ToString)
                    ' Stamp is always sent as 0 instead of a value from the row.
                    .SetParameter("Stamp", 0)
                    .SetParameter("AcPOSSysModuleButtonVisibilityTemplateMID", dr("AcPOSSysModuleButtonVisibilityTemplateMID").ToString)
                    ' Must use the same test as the SQL choice above. Otherwise the parameter list
                    ' and the parameters named in the statement would not match.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                        .SetParameter("CanPassword", dr("CanPassword").ToString)
                        .SetParameter("CanMSR", dr("CanMSR").ToString)
                        .SetParameter("CanFingerPrint", dr("CanFingerPrint").ToString)
                    End If
                End With
                ' Appends this row's rendered script, with its parameter values inlined, to
                ' strExecSP. The builder's whole contents are executed next.
                strExecSP.AppendLine(UpsertSQLClientCommand1.GenerateScript(UpsertSQLClientCommand1.SQL, False))
                Dim resultAsync As New SmartAccErrMsgList
                Try
                    Dim execCommand = New SmartCommand(strExecSP.ToString)
                    execCommand.ExecuteNonQueryCommand(eRscMaster)
                Catch ex As Exception
                    ' The exception text goes into the caller's list, so the loop continues and
                    ' the error gates below skip the later phases.
                    resultAsync.Add(ex.ToString)
                    eRscMaster.Add(resultAsync.Text)
                End Try

            Next

            ' Collects module-user upserts for the new users, one Exec per module row returned for
            ' each user's code.
            Dim strExecSyncSP As New Text.StringBuilder
            For Each dr As DataRow In dtServerData.Rows
                Dim SQLClientCommand As New SmartSQLClientCommand("Exec pfSyncAcPOSSysModuleUserSelectByUser @UserCode#s")
                SQLClientCommand.SetParameter("UserCode", dr("Code").ToString)
                Dim dtrecord = SQLClientCommand.ExecuteDataTable(eRscMaster)
                For Each drrecord As DataRow In dtrecord.Rows
                    Dim UpsertSQLCommand1 As New SmartCommand("Exec pfSyncAcPOSSysModuleUserAddNewUpdateExists @TranID#n, @UserCode#s ")
                    With UpsertSQLCommand1
                        .SetParameter("TranID", drrecord("TranID"))
                        .SetParameter("UserCode", dr("Code").ToString)
                    End With
                    strExecSyncSP.AppendLine(UpsertSQLCommand1.GenerateScript(UpsertSQLCommand1.SQL, False))
                Next
            Next
            ' Runs the batch only when at least one module row was found.
            If strExecSyncSP.ToString <> String.Empty Then
                Dim SmartCommand As New SmartCommand(strExecSyncSP.ToString)
                SmartCommand.ExecuteNonQueryCommand(eRscMaster)

                ' Clears the IsNew flag only after the module batch ran without errors. Users with
                ' no module rows therefore keep their flag.
                If eRscMaster.Count = 0 Then
                    For Each dr As DataRow In dtServerData.Rows
                        Dim UpdateSQLClientCommand1 As New SmartSQLClientCommand("Update AcPersonal Set IsNew='N' Where Code=@Code#s")
                        UpdateSQLClientCommand1.SetParameter("Code", dr("Code").ToString)
                        UpdateSQLClientCommand1.ExecuteNonQueryCommandAsync(eRscMaster)
                    Next
                End If

            End If


            ' Receives the two-table snapshot read from the extracted XML.
            Dim dtDownloadDataDS As New DataSet("MyDataSet")
            Dim SQLCommand1 = New SmartCommand("Exec pfSyncAcPersonalSelectAll @AcLocationID#s")
            SQLCommand1.SetParameter("AcLocationID", POSCounterLocationID)
            Try
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                    ' Putting the socket ID and a fresh GUID in the name keeps each download's
                    ' server file and local files separate.
                    FTargetDownloadFileID = $"{AcClientSocketID}-POSUser-{Guid.NewGuid.ToString}"
                    ' Asks for the select script's results to be written to a server-side zip
                    ' named after the ID. The connection string is rewritten into ADO.NET
                    ' keywords, so "MSSQL.NET?Server=X", "Database=Y" and "UserID=Z" become "Data
                    ' Source=X", "Initial Catalog=Y" and "User ID=Z".
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(
                        SQLCommand1.GenerateScript(False),
                   FTargetDownloadFileID,
                   SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    If Not (Directory.Exists(FTargetDownloadDirectory)) Then
                        Call Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                    ' Fetches the zip produced above. If nothing comes back, no local file is
                    ' written.
                    Dim binaryServerData = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID + ".zip")
                    If Not (binaryServerData Is Nothing) Then
                        Using fs = New FileStream(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID), FileMode.Create, FileAccess.Write)
                            binaryServerData.SaveToStream(fs)
                            fs.Flush()
                            fs.Close()
                        End Using
                    End If

                    Using fastZip As ComponentSoft.Compression.Zip = New ComponentSoft.Compression.Zip(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                        ' Extracts only *.xml entries into the download directory and overwrites
                        ' any existing file with the same name.
                        Dim transferOptions As ComponentSoft.IO.TransferOptions = New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Copy, True)
                        fastZip.ExtractAll(FTargetDownloadDirectory, transferOptions)
                        fastZip.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                    ' The XML is expected to be named after the same ID. The select must return
                    ' users as its first result set and module users as its second, because the
                    ' tables are renamed by position.
                    dtDownloadDataDS.ReadXml(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                    dtDownloadDataDS.Tables(0).TableName = "AcPersonal"
                    dtDownloadDataDS.Tables(1).TableName = "SysModuleUser"

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                Catch ex As Exception
                    eRscMaster.Add(ex.ToString)
                End Try
            Finally

                ' Runs after the inner catch as well, so the local zip and XML and the server copy
                ' are removed whether or not the download succeeded.
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID + ".zip") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                End If
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                End If

                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID + ".zip")
                pbarMaster.Position = pbarMaster.Properties.Maximum
            End Try

            If eRscMaster.Count = 0 Then
                ' From here the downloaded snapshot, not dtServerData, drives every update.
                Dim dtAcPersonal = dtDownloadDataDS.Tables("AcPersonal")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcPersonal.Rows.Count)
                For Each drAcPersonal As DataRow In dtAcPersonal.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                    'Upsert AcPersonal Starts
                    Using upsertCommand As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcPersonalAddNewUpdateExists"}
                        With upsertCommand
                            .Parameters.Add("@Code", SqlDbType.NVarChar).Value = drAcPersonal.Item("Code")
                            .Parameters.Add("@Name", SqlDbType.NVarChar).Value = drAcPersonal.Item("Name")
                            ' The downloaded Password column is passed as @FNBPassword.
                            .Parameters.Add("@FNBPassword", SqlDbType.NVarChar).Value = drAcPersonal.Item("Password")
                            .Parameters.Add("@Active", SqlDbType.NVarChar).Value = drAcPersonal.Item("Active")
                            .Parameters.Add("@isSupervisor", SqlDbType.NVarChar).Value = drAcPersonal.Item("isSupervisor")
                            .Parameters.Add("@MaxDiscPercD", SqlDbType.Decimal).Value = drAcPersonal.Item("MaxDiscPercD")
                            .Parameters.Add("@IsSystemUser", SqlDbType.NVarChar).Value = drAcPersonal.Item("IsSystemUser")
                            .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drAcPersonal.Item("CreateBy")
                            .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drAcPersonal.Item("CreateDate")
                            .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drAcPersonal.Item("EditBy")
                            .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drAcPersonal.Item("EditDate")
                            ' Downloaded users are written with IsNew set to "N".
                            .Parameters.Add("@IsNew", SqlDbType.NVarChar).Value = "N"
                            .Parameters.Add("@AcPOSSysModuleButtonVisibilityTemplateMID", SqlDbType.NVarChar).Value = drAcPersonal.Item("AcPOSSysModuleButtonVisibilityTemplateMID").ToString
                            If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                                .Parameters.Add("@CanPassword", SqlDbType.NVarChar).Value = drAcPersonal.Item("CanPassword")
                                .Parameters.Add("@CanMSR", SqlDbType.NVarChar).Value = drAcPersonal.Item("CanMSR")
                                .Parameters.Add("@CanFingerPrint", SqlDbType.NVarChar).Value = drAcPersonal.Item("CanFingerPrint")
                            End If
                            Dim result As New SmartAccErrMsgList
                            ' Reading .Result blocks until the upsert finishes, so each user is
                            ' written before its module rows are replaced.
                            result = SmartSQLClient.Instance.ExecuteNonQueryAsync(upsertCommand).Result
                            If result.Count > 0 Then
                                eRscMaster.Add(result.Text)
                            End If
                        End With
                    End Using
                    'Upsert AcPersonal Ends

                    'Upsert SysModuleUser Starts
                    Dim dtSysModuleUser = dtDownloadDataDS.Tables("SysModuleUser")
                    Dim sb As New StringBuilder

                    ' This command is used only to render a filter expression for DataTable.Select
                    ' on the snapshot's module rows.
                    Dim SQLCommand2 = New SmartCommand("Code = @Code#s")
                    SQLCommand2.SetParameter("Code", drAcPersonal.Item("Code").ToString)

                    If eRscMaster.Count = 0 Then
                        ' Reuses the first command object, with new SQL, to render the delete of
                        ' this user's existing module rows.
                        SQLClientCommand1.SQL = "DELETE SysModuleUser WHERE UserCode=@UserCode#s"
                        SQLClientCommand1.SetParameter("UserCode", drAcPersonal.Item("Code").ToString)

                        sb.AppendLine("SET NOCOUNT ON")
                        ' With XACT_ABORT ON, any failing statement rolls back the whole
                        ' transaction, so a user's module rows are either fully replaced or left
                        ' as they were.
                        sb.AppendLine("SET XACT_ABORT ON")
                        sb.AppendLine("BEGIN TRAN")
                        sb.AppendLine(SQLClientCommand1.GenerateScript(SQLClientCommand1.SQL))

                        ' Inserts one row for each snapshot module entry whose code matches this
                        ' user.
                        For Each dr As DataRow In dtSysModuleUser.Select(SQLCommand2.GenerateScript(False))
                            Dim InsertSQLClientCommand1 As New SmartSQLClientCommand("Exec pfSyncAcPOSSysModuleUserInsert @TranID#n, @UserCode#s")
                            With InsertSQLClientCommand1
                                .SetParameter("TranID", dr("TranID").ToString)
                                .SetParameter("UserCode", drAcPersonal.Item("Code").ToString)
                            End With
                            sb.AppendLine(InsertSQLClientCommand1.GenerateScript(InsertSQLClientCommand1.SQL))
                        Next

                        sb.AppendLine("COMMIT")

                        If sb.ToString <> String.Empty Then
                            Dim result As New SmartAccErrMsgList

                            ' Sends the delete, the inserts and the COMMIT as one batch and waits
                            ' for the result.
                            result = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
                            If result.Count > 0 Then
                                eRscMaster.Add(result.Text)
                            End If
                        End If
                    End If
                    'Upsert SysModuleUser Ends
                Next

                ' Deletes every AcPersonal code that is missing from the downloaded snapshot.
                Dim strExecDelSP As New Text.StringBuilder
                Dim SQLClientCommand = New SmartSQLClientCommand("SELECT Code FROM AcPersonal")
                Dim dtrecord = SQLClientCommand.ExecuteDataTable(eRscMaster)
                If eRscMaster.Count = 0 Then
                    For Each drrecord As DataRow In dtrecord.Rows
                        Dim SQLCommand2 = New SmartCommand("Code=@Code#s")
                        SQLCommand2.SetParameter("Code", drrecord("Code").ToString)
                        ' For example, a code "U9" present in AcPersonal but not in dtAcPersonal
                        ' gives an empty array, which queues deletes of both its SysModuleUser
                        ' rows and its AcPersonal row.
                        Dim drArr = dtAcPersonal.Select(SQLCommand2.GenerateScript(SQLCommand2.SQL, False))
                        If drArr.Length = 0 Then
                            ' SysModuleUser rows are deleted before their AcPersonal row in the
                            ' same statement.
                            Dim DeleteSQLCommand As New SmartCommand("DELETE FROM SysModuleUser Where UserCode=@Code#s ; DELETE FROM AcPersonal WHERE Code=@Code#s")
                            DeleteSQLCommand.SetParameter("Code", drrecord("Code").ToString)
                            strExecDelSP.AppendLine(DeleteSQLCommand.GenerateScript(DeleteSQLCommand.SQL, False))
                        End If
                    Next
                    ' Executes only if at least one code was queued.
                    If strExecDelSP.ToString <> String.Empty Then
                        Dim result As New SmartAccErrMsgList
                        result = SmartSQLClient.Instance.ExecuteNonQueryAsync(strExecDelSP.ToString).Result
                        If result.Count > 0 Then
                            eRscMaster.Add(result.Text)
                        End If
                    End If
                End If
            End If

        End If

        ' Runs even when earlier phases failed. This gate compares DynaModVersion without the
        ' hotfix suffix, against "2021.2 Build 0000".
        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2021.2 Build 0000" Then
            ' Reads the company's complexity flag using the company ID from SmartSQLClient.
            Dim SmartCommand = New SmartCommand("SELECT IsEnforcePasswordComplexityForPOSUser From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            SmartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtrecord = SmartCommand.ExecuteDataTable(eRscMaster)
            ' Issues one UPDATE of SysSetting for each returned row. With no rows, the local
            ' setting is left unchanged.
            For Each dr As DataRow In dtrecord.Rows
                Dim SmartSQLCommand As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnforcePasswordComplexityForPOSUser = @IsEnforcePasswordComplexityForPOSUser#s")
                SmartSQLCommand.SetParameter("IsEnforcePasswordComplexityForPOSUser", dr("IsEnforcePasswordComplexityForPOSUser").ToString)
                SmartSQLCommand.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        ' Appends the collected error text to the end entry only when errors occurred, and both
        ' cases are logged under the same batch-ID label.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS User Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS User Download ({SyncProcessBatchID})", "", "")
        End If
    End Sub

End Class
