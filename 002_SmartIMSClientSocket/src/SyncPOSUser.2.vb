' Synchronizes POS users, their module rights and related settings between two databases. One is
' reached through SmartSQLClientCommand and SmartSQLClient.Instance, where the POS-named
' fingerprint procedures run. The other is reached through SmartCommand, where the DynaMod-named
' ones run. SynchronizeData first makes sure several POS module entries exist on both sides, then
' pushes users found only on the SmartSQLClient side to the SmartCommand side, pulls users and
' rights back, copies button visibility templates, and removes local users and templates the other
' side no longer backs. Every step reports failures into one ByRef error list, and several later
' steps run only while that list is still empty, so an early error skips much of the rest.
Imports SmartAccLibrary

Public Class SyncPOSUser
    Inherits SmartSync

    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the POS user download in fixed phases and returns nothing: its outcome is the contents
    ''' of eRscMaster, which is written to the log at the end. pbarMaster and lblProgressStatus are
    ''' changed only through the InvokeIfRequired helpers, and pbarMaster's position is also read
    ''' back from the control.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Each log entry is tagged with SyncProcessBatchID, so this Start entry and the End entry
        ' written at the finish of the method can be matched.
        SmartAccLibrary.SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS User Download", SyncProcessBatchID), "", "")

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync POS User..."))

        ' The TranID and TranCode pair works as a marker: if the SmartSQLClient side already has
        ' 10250 under 'Allow F5 Change Qty', the whole conversion block below is skipped.
        Dim cmdCheck As New SmartSQLClientCommand("Select TranID From SysModule Where TranID = '10250' And TranCode = 'Allow F5 Change Qty'")
        Dim dtCheck As DataTable = cmdCheck.ExecuteDataTable()
        If dtCheck.Rows.Count = 0 Then
            Dim cmdCheckPOS As New SmartCommand("Select TranID From AcPOSSysModule Where TranID='10250' And TranCode='Allow F5 Change Qty'")
            Dim dtCheckPOS As DataTable = cmdCheckPOS.ExecuteDataTable(eRscMaster)
            ' The SmartCommand side already uses the new code, so only the local SysModule row
            ' needs renaming; the TranCode <> filter makes a repeat run change nothing.
            If dtCheckPOS.Rows.Count > 0 Then
                Dim cmdUpdate As New SmartSQLClientCommand("Update SysModule Set TranCode = 'Allow F5 Change Qty' Where TranID = '10250' And TranCode <> 'Allow F5 Change Qty'")
                cmdUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' Neither side has the new code yet. The script turns a 'Not Allow' list into an
                ' 'Allow' list on the SmartCommand side: users and groups that held 10250 lose it
                ' and everyone else gains it. Example: users A, B and C with A listed under 'Not
                ' Allow' end with B and C listed; groups G1, G2 and G3 with G2 listed end with G1
                ' and G3.
                Dim sbUpdate As New Text.StringBuilder
                sbUpdate.AppendLine("IF EXISTS(select 1 from AcPOSSysModule where ModuleID=90002 and TranID=10250 and TranCode='Not Allow F5 Change Qty')")
                sbUpdate.AppendLine("BEGIN")
                ' The temp tables are dropped first in case an earlier batch on the same
                ' connection left them behind, because SELECT INTO fails when the target already
                ' exists.
                sbUpdate.AppendLine("if object_id('tempdb.dbo.#AcPOSSysModuleUser10250NotAllow') is not null")
                sbUpdate.AppendLine("drop table #AcPOSSysModuleUser10250NotAllow")

                sbUpdate.AppendLine("if object_id('tempdb.dbo.#AcPOSSysModuleUser10250Allow') is not null")
                sbUpdate.AppendLine("drop table #AcPOSSysModuleUser10250Allow")

                ' Takes a snapshot of the current holders of 10250 before they are deleted below,
                ' because the allow list is computed from what it excludes.
                sbUpdate.AppendLine("select TranID,UserCode  into #AcPOSSysModuleUser10250NotAllow ")
                sbUpdate.AppendLine("from AcPOSSysModuleUser")
                sbUpdate.AppendLine("where TranID=10250")
                sbUpdate.AppendLine("and exists(select 1 from AcPOSSysModule where ModuleID=90002 and TranID=10250 and TranCode='Not Allow F5 Change Qty')")

                ' Pairs every AcPersonal code not in the snapshot with the module row's TranID.
                ' This runs before the TranCode update, so the module row still matches by
                ' ModuleID and TranID alone.
                sbUpdate.AppendLine("select sm.TranID,p.Code as UserCode ")
                sbUpdate.AppendLine("into #AcPOSSysModuleUser10250Allow ")
                sbUpdate.AppendLine("from AcPOSSysModule sm")
                sbUpdate.AppendLine("cross join AcPersonal p")
                sbUpdate.AppendLine("where sm.ModuleID=90002 and sm.TranID=10250")
                sbUpdate.AppendLine("and p.Code not in(select UserCode from #AcPOSSysModuleUser10250NotAllow)")

                ' The rename, delete and reinsert all sit inside the IF EXISTS block, so a second
                ' run, which no longer finds 'Not Allow', changes nothing.
                sbUpdate.AppendLine("Update AcPOSSysModule Set TranCode='Allow F5 Change Qty'")
                sbUpdate.AppendLine("Where ModuleID=90002 and TranID=10250 and TranCode='Not Allow F5 Change Qty'")

                ' All 10250 user rows are removed before the allow list is inserted, so the table
                ' ends up holding exactly the inverted set.
                sbUpdate.AppendLine("Delete From AcPOSSysModuleUser where TranID=10250")

                sbUpdate.AppendLine("Insert Into AcPOSSysModuleUser(TranID,UserCode)")
                sbUpdate.AppendLine("Select TranID,UserCode from #AcPOSSysModuleUser10250Allow t ")
                sbUpdate.AppendLine("where not exists(select 1 from AcPOSSysModuleUser smu where smu.TranID=t.TranID and smu.UserCode=t.UserCode)")

                sbUpdate.AppendLine("if object_id('tempdb.dbo.#AcPOSSysModuleUserGroup10250') is not null")
                sbUpdate.AppendLine("drop table #AcPOSSysModuleUserGroup10250")

                ' Group rights are inverted the same way: the existing 10250 groups are saved and
                ' deleted, then every AcPOSUserGroup not among the saved ones is inserted.
                sbUpdate.AppendLine("SELECT" & vbTab & "AcPOSUserGroupID")
                sbUpdate.AppendLine("INTO" & vbTab & "#AcPOSSysModuleUserGroup10250")
                sbUpdate.AppendLine("FROM" & vbTab & "AcPOSSysModuleUserGroup")
                sbUpdate.AppendLine("WHERE" & vbTab & "TranID = 10250")

                sbUpdate.AppendLine("DELETE" & vbTab & "AcPOSSysModuleUserGroup")
                sbUpdate.AppendLine("WHERE" & vbTab & "TranID = 10250")

                sbUpdate.AppendLine("INSERT INTO" & vbTab & "AcPOSSysModuleUserGroup (TranID, AcPOSUserGroupID)")
                sbUpdate.AppendLine("SELECT" & vbTab & "'10250' AS TranID, AcPOSUserGroupID FROM AcPOSUserGroup a")
                sbUpdate.AppendLine("WHERE NOT EXISTS (SELECT 1 FROM #AcPOSSysModuleUserGroup10250 b WHERE a.AcPOSUserGroupID = b.AcPOSUserGroupID)")

                sbUpdate.AppendLine("END")

                ' The whole conversion is sent to the SmartCommand side as one batch.
                Dim cmdUpdate As New SmartCommand(sbUpdate.ToString)
                cmdUpdate.ExecuteNonQueryCommand(eRscMaster)

                ' The local SysModule rename follows only when no error has been recorded so far
                ' in this call, whether or not the IF EXISTS branch actually ran.
                If eRscMaster.Count = 0 Then
                    Dim cmdUpdateD As New SmartSQLClientCommand("Update SysModule Set TranCode = 'Allow F5 Change Qty' Where TranID = '10250' And TranCode <> 'Allow F5 Change Qty'")
                    cmdUpdateD.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

            End If
        End If

        ' Adds module 10260 ('Qty Button') on the SmartCommand side if it is missing and grants it
        ' to every AcPersonal user. Groups get it only if AcPOSSysModuleUserGroup already holds a
        ' row, so an empty group-rights table stays empty. The IF NOT EXISTS inside the script
        ' repeats the check, so running the script twice does not add a second module row.
        Dim cmdCheckPOS10260 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10260'")
        Dim dtCheckPOS10260 As DataTable = cmdCheckPOS10260.ExecuteDataTable(eRscMaster)
        If dtCheckPOS10260.Rows.Count = 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from AcPOSSysModule where TranID='10260')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into AcPOSSysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10260' as TranID,Code as UserCode from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from AcPOSSysModuleUser where TranID='10260' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("  If Exists(select top 1 * from AcPOSSysModuleUserGroup)")
            sbUpdate.AppendLine("  Begin")
            sbUpdate.AppendLine("    Insert Into AcPOSSysModuleUserGroup(TranID,AcPOSUserGroupID)")
            sbUpdate.AppendLine("    select '10260' as TranID,AcPOSUserGroupID from AcPOSUserGroup ug")
            sbUpdate.AppendLine("    where not exists(select 1 from AcPOSSysModuleUserGroup where TranID='10260' and AcPOSUserGroupID=ug.AcPOSUserGroupID)")
            sbUpdate.AppendLine("  End")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into AcPOSSysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90002' as ModuleID,'Sales Transaction' as ModuleCode,'10260' as TranID,'Qty Button' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommand(eRscMaster)
        End If

        ' The table is queried again after the insert above, so a module that was just created on
        ' the SmartCommand side is mirrored to the local SysModule and SysModuleUser in the same
        ' run. The mirror has no group table: only users are granted the right, and only when
        ' SysModule lacks the TranID.
        Dim cmdCheckPOSD10260 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10260'")
        Dim dtCheckPOSD10260 As DataTable = cmdCheckPOSD10260.ExecuteDataTable(eRscMaster)
        If dtCheckPOSD10260.Rows.Count > 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from SysModule where TranID='10260')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into SysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10260' as TranID,Code as UserCode  from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from SysModuleUser where TranID='10260' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into SysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90002' as ModuleID,'Sales Transaction' as ModuleCode,'10260' as TranID,'Qty Button' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartSQLClientCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
        End If

        ' Uses the same pattern as 10260 for TranID 10262 ('INCard Full Info') under module 90002.
        Dim cmdCheckPOS10262 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10262'")
        Dim dtCheckPOS10262 As DataTable = cmdCheckPOS10262.ExecuteDataTable(eRscMaster)
        If dtCheckPOS10262.Rows.Count = 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from AcPOSSysModule where TranID='10262')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into AcPOSSysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10262' as TranID,Code as UserCode from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from AcPOSSysModuleUser where TranID='10262' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("  If Exists(select top 1 * from AcPOSSysModuleUserGroup)")
            sbUpdate.AppendLine("  Begin")
            sbUpdate.AppendLine("    Insert Into AcPOSSysModuleUserGroup(TranID,AcPOSUserGroupID)")
            sbUpdate.AppendLine("    select '10262' as TranID,AcPOSUserGroupID from AcPOSUserGroup ug")
            sbUpdate.AppendLine("    where not exists(select 1 from AcPOSSysModuleUserGroup where TranID='10262' and AcPOSUserGroupID=ug.AcPOSUserGroupID)")
            sbUpdate.AppendLine("  End")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into AcPOSSysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90002' as ModuleID,'Sales Transaction' as ModuleCode,'10262' as TranID,'INCard Full Info' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommand(eRscMaster)
        End If

        ' The local mirror of 10262 grants it to every AcPersonal user on the SmartSQLClient side.
        Dim cmdCheckPOSD10262 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10262'")
        Dim dtCheckPOSD10262 As DataTable = cmdCheckPOSD10262.ExecuteDataTable(eRscMaster)
        If dtCheckPOSD10262.Rows.Count > 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from SysModule where TranID='10262')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into SysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10262' as TranID,Code as UserCode  from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from SysModuleUser where TranID='10262' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into SysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90002' as ModuleID,'Sales Transaction' as ModuleCode,'10262' as TranID,'INCard Full Info' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartSQLClientCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
        End If

        ' Uses the same pattern for TranID 10267, under a different module, 90024 ('Report').
        Dim cmdCheckPOS10267 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10267'")
        Dim dtCheckPOS10267 As DataTable = cmdCheckPOS10267.ExecuteDataTable(eRscMaster)
        If dtCheckPOS10267.Rows.Count = 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from AcPOSSysModule where TranID='10267')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into AcPOSSysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10267' as TranID,Code as UserCode from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from AcPOSSysModuleUser where TranID='10267' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("  If Exists(select top 1 * from AcPOSSysModuleUserGroup)")
            sbUpdate.AppendLine("  Begin")
            sbUpdate.AppendLine("    Insert Into AcPOSSysModuleUserGroup(TranID,AcPOSUserGroupID)")
            sbUpdate.AppendLine("    select '10267' as TranID,AcPOSUserGroupID from AcPOSUserGroup ug")
            sbUpdate.AppendLine("    where not exists(select 1 from AcPOSSysModuleUserGroup where TranID='10267' and AcPOSUserGroupID=ug.AcPOSUserGroupID)")
            sbUpdate.AppendLine("  End")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into AcPOSSysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90024' as ModuleID,'Report' as ModuleCode,'10267' as TranID,'Report Function - Date Range Filter' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommand(eRscMaster)
        End If

        ' The local mirror of 10267 is created only when the SmartCommand side has the module and
        ' SysModule does not.
        Dim cmdCheckPOSD10267 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10267'")
        Dim dtCheckPOSD10267 As DataTable = cmdCheckPOSD10267.ExecuteDataTable(eRscMaster)
        If dtCheckPOSD10267.Rows.Count > 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from SysModule where TranID='10267')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into SysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10267' as TranID,Code as UserCode  from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from SysModuleUser where TranID='10267' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into SysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90024' as ModuleID,'Report' as ModuleCode,'10267' as TranID,'Report Function - Date Range Filter' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartSQLClientCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
        End If

        ' 10268 ('Exchange Item') is granted only to users and groups that already hold 10060.
        ' Example: with users A and B where only A holds 10060, A gets the new right and B does
        ' not.
        Dim cmdCheckPOS10268 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10268'")
        Dim dtCheckPOS10268 As DataTable = cmdCheckPOS10268.ExecuteDataTable(eRscMaster)
        If dtCheckPOS10268.Rows.Count = 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from AcPOSSysModule where TranID='10268')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into AcPOSSysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10268' as TranID,Code as UserCode from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from AcPOSSysModuleUser where TranID='10268' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("and exists(select 1 from AcPOSSysModuleUser where TranID='10060' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("  If Exists(select top 1 * from AcPOSSysModuleUserGroup)")
            sbUpdate.AppendLine("  Begin")
            sbUpdate.AppendLine("    Insert Into AcPOSSysModuleUserGroup(TranID,AcPOSUserGroupID)")
            sbUpdate.AppendLine("    select '10268' as TranID,AcPOSUserGroupID from AcPOSUserGroup ug")
            sbUpdate.AppendLine("    where not exists(select 1 from AcPOSSysModuleUserGroup where TranID='10268' and AcPOSUserGroupID=ug.AcPOSUserGroupID)")
            sbUpdate.AppendLine("    and exists(select 1 from AcPOSSysModuleUserGroup where TranID='10060' and AcPOSUserGroupID=ug.AcPOSUserGroupID)")
            sbUpdate.AppendLine("  End")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into AcPOSSysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90002' as ModuleID,'Sales Transaction' as ModuleCode,'10268' as TranID,'Exchange Item' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommand(eRscMaster)
        End If

        ' The local mirror applies the 10060 condition against SysModuleUser on the SmartSQLClient
        ' side, so its holders come from that side's 10060 rows, not from the SmartCommand side's.
        Dim cmdCheckPOSD10268 As New SmartCommand("Select TranID From AcPOSSysModule Where TranID = '10268'")
        Dim dtCheckPOSD10268 As DataTable = cmdCheckPOSD10268.ExecuteDataTable(eRscMaster)
        If dtCheckPOSD10268.Rows.Count > 0 Then
            Dim sbUpdate As New Text.StringBuilder
            sbUpdate.AppendLine("If not exists(select 1 from SysModule where TranID='10268')")
            sbUpdate.AppendLine("Begin")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("Insert Into SysModuleUser(TranID,UserCode)")
            sbUpdate.AppendLine("select '10268' as TranID,Code as UserCode  from AcPersonal")
            sbUpdate.AppendLine("where not exists(select 1 from SysModuleUser where TranID='10268' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("and exists (select 1 from SysModuleUser where TranID='10060' and UserCode=AcPersonal.Code)")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("insert into SysModule(ModuleID,ModuleCode,TranID,TranCode)")
            sbUpdate.AppendLine("select '90002' as ModuleID,'Sales Transaction' as ModuleCode,'10268' as TranID,'Exchange Item' as TranCode")
            sbUpdate.AppendLine("")
            sbUpdate.AppendLine("End")

            Dim cmdUpdate As New SmartSQLClientCommand(sbUpdate.ToString)
            cmdUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
        End If

        ' This location code is sent with every pushed user and passed to the pull query below.
        Dim strAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' Push phase: reads users from the SmartSQLClient side. The same command object is reused
        ' later only to render a DELETE script.
        Dim cmd As New SmartSQLClientCommand("Exec pfSyncAcPersonalSelect")

        ' dtServerData is a field, not a local variable, so it keeps the filtered push rows after
        ' this method returns.
        dtServerData = cmd.ExecuteDataTable(eRscMaster)

        Dim sbBatchInsertAcPersonal As New System.Text.StringBuilder

        ' Removes every server row whose Code already exists on the SmartCommand side, leaving
        ' only the users that still need creating there. Delete only marks a row, so the inner
        ' loop can keep enumerating; AcceptChanges then drops the marked rows before the next
        ' outer pass, so no deleted row is read again. Example: server rows U1, U2 and U3 with U2
        ' already present leave U1 and U3.
        For Each RowAcPersonalExist As DataRow In New SmartCommand("SELECT Code FROM AcPersonal").ExecuteDataTable(eRscMaster).Rows
            For Each rowsData As DataRow In dtServerData.Rows
                'remove from client datatable if already exist 
                If rowsData("Code") = RowAcPersonalExist("Code") Then
                    rowsData.Delete()
                End If
            Next
            dtServerData.AcceptChanges()

        Next

        ' The push, pull and cleanup phases run only if nothing has failed so far, including the
        ' module setup above.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            For Each row1 As DataRow In dtServerData.Rows

                ' The position is read back from the control and raised by one per row. DoEvents
                ' lets the message loop repaint the bar during the long loop.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                ' The two forms of the call differ only by the three trailing Can* placeholders.
                Dim sql As String = "Exec pfSyncAcPersonalAddNewUpdateExists @AcLocationID#s, @Code#s, @Name#s, @Password#s, @IsSupervisor#s, @IsSystemUser#s, @MaxDiscPercD#n, @Active#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n, @AcPOSSysModuleButtonVisibilityTemplateMID#s"
                ' Versions are compared as strings, character by character, so the order matches
                ' version order when both strings share the same fixed-width layout: '2021.2 Build
                ' 0010' >= '2021.2 Build 0005' holds because '1' > '0' at the first differing
                ' character. This condition must stay identical to the one that guards the Can*
                ' parameters below, or the SQL text and the parameter set disagree.
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    sql = "Exec pfSyncAcPersonalAddNewUpdateExists @AcLocationID#s, @Code#s, @Name#s, @Password#s, @IsSupervisor#s, @IsSystemUser#s, @MaxDiscPercD#n, @Active#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n, @AcPOSSysModuleButtonVisibilityTemplateMID#s, @CanPassword#s, @CanMSR#s, @CanFingerPrint#s"

                End If

                Dim cmdSync As New SmartCommand(sql)
                With cmdSync
                    .SetParameter("AcLocationID", strAcLocationID)
                    .SetParameter("Code", row1("Code").ToString)
                    .SetParameter("Name", row1("Name").ToString)
                    ' The SmartSQLClient column FNBPassword feeds the Password placeholder. The
                    ' pull loop below maps the other way, from Password to @FNBPassword.
                    .SetParameter("Password", row1("FNBPassword").ToString)
                    .SetParameter("IsSupervisor", row1("IsSupervisor").ToString)
                    .SetParameter("IsSystemUser", row1("IsSystemUser").ToString)
                    .SetParameter("MaxDiscPercD", row1("MaxDiscPercD").ToString)
                    .SetParameter("Active", row1("Active").ToString)
                    .SetParameter("CreateBy", row1("CreateBy").ToString)
                    .SetParameter("CreateDate", row1("CreateDate").ToString)
                    .SetParameter("EditBy", row1("EditBy").ToString)
                    .SetParameter("EditDate", row1("EditDate").ToString)
                    ' Stamp is always sent as 0 and is not copied from the row.
                    .SetParameter("Stamp", 0)
                    .SetParameter("AcPOSSysModuleButtonVisibilityTemplateMID", row1("AcPOSSysModuleButtonVisibilityTemplateMID").ToString)
                    If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                        .SetParameter("CanPassword", row1("CanPassword").ToString)
                        .SetParameter("CanMSR", row1("CanMSR").ToString)
                        .SetParameter("CanFingerPrint", row1("CanFingerPrint").ToString)
                    End If
                End With

                ' sbBatchInsertAcPersonal is never cleared, so each pass executes the scripts of
                ' every row so far. With three rows, the first user's call runs three times and
                ' the last one once.
                sbBatchInsertAcPersonal.AppendLine(cmdSync.GenerateScript(cmdSync.SQL))

                ' erscTemp only wraps the exception text; errors the command reports itself go
                ' straight into eRscMaster.
                Dim erscTemp As New SmartAccErrMsgList
                Try

                    Dim SmartCommandBatchInsertSysModuleUser01 As New SmartCommand(sbBatchInsertAcPersonal.ToString)
                    SmartCommandBatchInsertSysModuleUser01.ExecuteNonQueryCommand(eRscMaster)
                Catch ex As Exception
                    erscTemp.Add(ex.ToString)
                    eRscMaster.Add(erscTemp.Text)
                End Try


            Next

            'Insert UserGroup
            Dim sbBatchInsertAcPOSSysModuleUser02 As New System.Text.StringBuilder
            ' For each pushed user, that user's rights are read from the SmartSQLClient side and
            ' rendered into one batch for the SmartCommand side, which is sent once after the
            ' loop.
            For Each rowData As DataRow In dtServerData.Rows
                Dim cmdTemp01 As New SmartSQLClientCommand("Exec pfSyncAcPOSSysModuleUserSelectByUser @UserCode#s")
                cmdTemp01.SetParameter("UserCode", rowData("Code").ToString)

                Dim dtServerData02 As DataTable = cmdTemp01.ExecuteDataTable(eRscMaster)

                For Each rowDataAcPOSSysModuleUser As DataRow In dtServerData02.Rows
                    ' TranID is passed as the raw column value, while UserCode is converted to
                    ' text.
                    Dim cmdSync02 As New SmartCommand("Exec pfSyncAcPOSSysModuleUserAddNewUpdateExists @TranID#n, @UserCode#s ")
                    With cmdSync02
                        .SetParameter("TranID", rowDataAcPOSSysModuleUser("TranID"))
                        .SetParameter("UserCode", rowData("Code").ToString)
                    End With

                    sbBatchInsertAcPOSSysModuleUser02.AppendLine(cmdSync02.GenerateScript(cmdSync02.SQL))
                Next
            Next

            ' The batch is empty when no pushed user has any rights row, and in that case IsNew is
            ' left unchanged for all of them, including users whose creation succeeded.
            If sbBatchInsertAcPOSSysModuleUser02.ToString <> String.Empty Then
                Dim cmdBatchSubmit02 As New SmartCommand(sbBatchInsertAcPOSSysModuleUser02.ToString)
                cmdBatchSubmit02.ExecuteNonQueryCommand(eRscMaster)

                ' IsNew='N' is written on the SmartSQLClient side only after the users and their
                ' rights reached the other side with no error recorded in this call.
                If eRscMaster.Count = 0 Then
                    For Each rowData As DataRow In dtServerData.Rows
                        Dim cmdUpdate As New SmartSQLClientCommand("Update AcPersonal Set IsNew='N' Where Code=@Code#s")
                        cmdUpdate.SetParameter("Code", rowData("Code").ToString)
                        cmdUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
                    Next
                End If
            End If

            'sync data that never exist in counter , if exist alerady then update
            Dim cmdSyncModuleUserSelect As New SmartCommand("Exec pfSyncAcPersonalSelect @AcLocationID#s")
            ' cmdSyncModuleUserSelect gets new SQL for each user's rights inside the loop, so this
            ' AcLocationID parameter serves only the first query.
            cmdSyncModuleUserSelect.SetParameter("AcLocationID", strAcLocationID)

            ' Pull phase: users returned for strAcLocationID from the SmartCommand side are
            ' written to the SmartSQLClient side. This table later also decides which local users
            ' are deleted.
            Dim dtPosCounterSyncData As DataTable = cmdSyncModuleUserSelect.ExecuteDataTable(eRscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPosCounterSyncData.Rows.Count)

            For Each rowC As DataRow In dtPosCounterSyncData.Rows

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                ' A plain SqlCommand with no connection set here. It is handed to
                ' SmartSQLClient.Instance, and .Result blocks this thread until that call
                ' completes.
                Dim cmdInsert As SqlClient.SqlCommand = New SqlClient.SqlCommand

                cmdInsert.CommandType = CommandType.StoredProcedure
                cmdInsert.CommandText = "pfSyncAcPersonalAddNewUpdateExists"

                ' Using disposes the command once the result has been read.
                Using cmdInsert
                    With cmdInsert
                        .Parameters.Add("@Code", SqlDbType.NVarChar).Value = rowC("Code")
                        .Parameters.Add("@Name", SqlDbType.NVarChar).Value = rowC("Name")
                        .Parameters.Add("@FNBPassword", SqlDbType.NVarChar).Value = rowC("Password")
                        .Parameters.Add("@Active", SqlDbType.NVarChar).Value = rowC("Active")
                        .Parameters.Add("@isSupervisor", SqlDbType.NVarChar).Value = rowC("isSupervisor")
                        ' Unlike the text scripts, these parameters are typed: MaxDiscPercD goes
                        ' as Decimal and the dates as DateTime.
                        .Parameters.Add("@MaxDiscPercD", SqlDbType.Decimal).Value = rowC("MaxDiscPercD")
                        .Parameters.Add("@IsSystemUser", SqlDbType.NVarChar).Value = rowC("IsSystemUser")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = rowC("CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = rowC("CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = rowC("EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = rowC("EditDate")
                        ' Pulled users are stored with IsNew='N', the same value the push phase
                        ' writes after uploading a new user.
                        .Parameters.Add("@IsNew", SqlDbType.NVarChar).Value = "N"
                        .Parameters.Add("@AcPOSSysModuleButtonVisibilityTemplateMID", SqlDbType.NVarChar).Value = rowC("AcPOSSysModuleButtonVisibilityTemplateMID").ToString

                        ' This is the same version gate as in the push loop; the Can* values are
                        ' added only when both versions meet it.
                        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                            .Parameters.Add("@CanPassword", SqlDbType.NVarChar).Value = rowC("CanPassword")
                            .Parameters.Add("@CanMSR", SqlDbType.NVarChar).Value = rowC("CanMSR")
                            .Parameters.Add("@CanFingerPrint", SqlDbType.NVarChar).Value = rowC("CanFingerPrint")
                        End If

                    End With

                    Dim erscTemp As New SmartAccErrMsgList

                    erscTemp = New SmartAccErrMsgList
                    erscTemp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdInsert).Result

                    ' A failure for one user is recorded but does not stop the loop. It does stop
                    ' the rights rebuild for this user and every later one, because that step
                    ' checks eRscMaster.Count.
                    If erscTemp.Count > 0 Then
                        eRscMaster.Add(erscTemp.Text)
                    End If
                End Using

                'sync Group Menu User
                cmdSyncModuleUserSelect.SQL = "Exec pfSyncAcPOSSysModuleUserSelect @UserCode#s"
                ' This user's rights are read from the SmartCommand side.
                cmdSyncModuleUserSelect.SetParameter("UserCode", rowC("Code").ToString)

                Dim dtPosCounterSyncDataSysModuleUser As DataTable = cmdSyncModuleUserSelect.ExecuteDataTable(eRscMaster)

                Dim sbBatchInsertSysModuleUser01 As New System.Text.StringBuilder
                ' Skipped once any error is recorded, so after one user fails, no later user's
                ' rights are rebuilt in this run.
                If eRscMaster.Count = 0 Then

                    ' cmd, the SmartSQLClientCommand from the push phase, is reused only to render
                    ' the DELETE text and is not executed.
                    cmd.SQL = "DELETE SysModuleUser WHERE UserCode=@UserCode#s"
                    cmd.SetParameter("UserCode", rowC("Code").ToString)
                    ' The delete and all inserts run in one transaction with XACT_ABORT ON, so a
                    ' runtime error rolls back the whole batch and the user keeps the old rights
                    ' instead of none. Example: local rights 100 and 200 against remote rights 100
                    ' and 300 end as exactly 100 and 300.
                    sbBatchInsertSysModuleUser01.AppendLine("SET NOCOUNT ON")
                    sbBatchInsertSysModuleUser01.AppendLine("SET XACT_ABORT ON")
                    sbBatchInsertSysModuleUser01.AppendLine("BEGIN TRAN")
                    sbBatchInsertSysModuleUser01.AppendLine(cmd.GenerateScript(cmd.SQL))

                    For Each rowData As DataRow In dtPosCounterSyncDataSysModuleUser.Rows

                        Dim SmartCommand01 As New SmartSQLClientCommand("Exec pfSyncAcPOSSysModuleUserInsert @TranID#n, @UserCode#s")
                        SmartCommand01.SetParameter("TranID", rowData("TranID").ToString)
                        SmartCommand01.SetParameter("UserCode", rowC("Code").ToString)
                        sbBatchInsertSysModuleUser01.AppendLine(SmartCommand01.GenerateScript(SmartCommand01.SQL))

                    Next

                    sbBatchInsertSysModuleUser01.AppendLine("COMMIT")

                    ' The builder always holds the transaction lines at this point, so this test
                    ' always passes and the batch is always sent.
                    If sbBatchInsertSysModuleUser01.ToString <> String.Empty Then
                        Dim erscTemp02 As New SmartAccErrMsgList
                        erscTemp02 = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbBatchInsertSysModuleUser01.ToString).Result

                        If erscTemp02.Count > 0 Then
                            eRscMaster.Add(erscTemp02.Text)
                        End If
                    End If
                End If
            Next

            ' Every template master row is sent on each run, not only changed ones. dtAPSMBVTempM
            ' is also kept to protect these IDs from the deletion below.
            Dim cmdSelectAPSMBVTempM As New SmartCommand("Select * From AcPOSSysModuleButtonVisibilityTemplateM")
            Dim dtAPSMBVTempM As DataTable = cmdSelectAPSMBVTempM.ExecuteDataTable(eRscMaster)
            For Each row10 As DataRow In dtAPSMBVTempM.Rows
                Dim cmdSync10 As New SmartSQLClientCommand("Exec pfSyncAcPOSSysModuleButtonVisibilityTemplateMAddNewUpdateExists @AcPOSSysModuleButtonVisibilityTemplateMID#s,@AcPOSSysModuleButtonVisibilityTemplateMDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n")
                cmdSync10.SetParameter("AcPOSSysModuleButtonVisibilityTemplateMID", row10("AcPOSSysModuleButtonVisibilityTemplateMID").ToString)
                cmdSync10.SetParameter("AcPOSSysModuleButtonVisibilityTemplateMDesc", row10("AcPOSSysModuleButtonVisibilityTemplateMDesc").ToString)
                cmdSync10.SetParameter("CreateBy", row10("CreateBy").ToString)
                cmdSync10.SetParameter("CreateDate", row10("CreateDate").ToString)
                cmdSync10.SetParameter("EditBy", row10("EditBy").ToString)
                cmdSync10.SetParameter("EditDate", row10("EditDate").ToString)
                cmdSync10.SetParameter("Stamp", row10("Stamp").ToString)
                ' Each master row is sent on its own. Its errors go into eRscMaster, and any error
                ' there blocks the template deletion step below.
                cmdSync10.ExecuteNonQueryCommandAsync(eRscMaster)
            Next

            ' Only detail rows edited since the stored SyncDate for this socket's 'POSUser' entry
            ' are sent. If no such entry exists, the subquery yields NULL, the comparison is never
            ' true and no detail row is selected; more than one entry makes the subquery fail.
            Dim cmdSelectAPSMBVTempD As New SmartCommand("Select * From AcPOSSysModuleButtonVisibilityTemplateD Where EditDate >= (Select SyncDate From AcClientSocketSyncAs Where AcClientSocketID=@AcClientSocketID#s And AcClientSocketSyncID = 'POSUser')")
            cmdSelectAPSMBVTempD.SetParameter("AcClientSocketID", AcClientSocketID)
            Dim dtAPSMBVTempD As DataTable = cmdSelectAPSMBVTempD.ExecuteDataTable(eRscMaster)
            For Each row11 As DataRow In dtAPSMBVTempD.Rows
                Dim cmdSync11 As New SmartSQLClientCommand("Exec pfSyncAcPOSSysModuleButtonVisibilityTemplateDAddNewUpdateExists @AcPOSSysModuleButtonVisibilityTemplateDID#s,@AcPOSSysModuleButtonVisibilityTemplateMID#s,@TranID#s,@IsAllow#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n")
                cmdSync11.SetParameter("AcPOSSysModuleButtonVisibilityTemplateMID", row11("AcPOSSysModuleButtonVisibilityTemplateMID").ToString)
                cmdSync11.SetParameter("AcPOSSysModuleButtonVisibilityTemplateDID", row11("AcPOSSysModuleButtonVisibilityTemplateDID").ToString)
                cmdSync11.SetParameter("TranID", row11("TranID").ToString)
                cmdSync11.SetParameter("IsAllow", row11("IsAllow").ToString)
                cmdSync11.SetParameter("CreateBy", row11("CreateBy").ToString)
                cmdSync11.SetParameter("CreateDate", row11("CreateDate").ToString)
                cmdSync11.SetParameter("EditBy", row11("EditBy").ToString)
                cmdSync11.SetParameter("EditDate", row11("EditDate").ToString)
                cmdSync11.SetParameter("Stamp", row11("Stamp").ToString)
                cmdSync11.ExecuteNonQueryCommandAsync(eRscMaster)
            Next

            'Delete AcPOSSysModuleButtonVisibilityTemplate which is not exists in AcPersonal
            If eRscMaster.Count = 0 Then
                ' The candidates are local template masters that no local AcPersonal row
                ' references. Rows that still exist in dtAPSMBVTempM are then removed from the
                ' candidates, so only templates missing from both are deleted. Example:
                ' unreferenced T1 and T2 locally, with T1 in the master list, deletes only T2.
                Dim cmdGetAPSMBVTempWhichShouldBeDelete As New SmartSQLClientCommand("Select AcPOSSysModuleButtonVisibilityTemplateMID From AcPOSSysModuleButtonVisibilityTemplateM a Where Not Exists (Select 1 From AcPersonal b Where a.AcPOSSysModuleButtonVisibilityTemplateMID=b.AcPOSSysModuleButtonVisibilityTemplateMID)")
                Dim dtAPSMBVTempWhichShouldBeDelete As DataTable = cmdGetAPSMBVTempWhichShouldBeDelete.ExecuteDataTable()
                'Remove AcPOSSysModuleButtonVisibilityTemplateMID that not exists in AcPersonal from dtAPSMBVTempM
                For Each row12 As DataRow In dtAPSMBVTempM.Rows
                    ' Uses the same pattern as the push filter: Delete marks the candidate, and
                    ' AcceptChanges removes it before the next master row is compared.
                    For Each row13 As DataRow In dtAPSMBVTempWhichShouldBeDelete.Rows
                        If row12("AcPOSSysModuleButtonVisibilityTemplateMID").ToString = row13("AcPOSSysModuleButtonVisibilityTemplateMID").ToString Then
                            row13.Delete()
                        End If
                    Next
                    dtAPSMBVTempWhichShouldBeDelete.AcceptChanges()
                Next

                'Delete from AcPOSSysModuleButtonVisibilityTemplate
                For Each row14 As DataRow In dtAPSMBVTempWhichShouldBeDelete.Rows
                    ' Detail rows are deleted before their master in the same batch, so no detail
                    ' row is left pointing at a removed master.
                    Dim cmdDelete14 As New SmartSQLClientCommand("Delete AcPOSSysModuleButtonVisibilityTemplateD Where AcPOSSysModuleButtonVisibilityTemplateMID=@AcPOSSysModuleButtonVisibilityTemplateMID#s ; Delete AcPOSSysModuleButtonVisibilityTemplateM Where AcPOSSysModuleButtonVisibilityTemplateMID=@AcPOSSysModuleButtonVisibilityTemplateMID#s")
                    ' row14(0) is the template ID, the only column the candidate query selects.
                    cmdDelete14.SetParameter("AcPOSSysModuleButtonVisibilityTemplateMID", row14(0).ToString)
                    cmdDelete14.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
            End If

            ' Delete User in SysModuleUser if no longer exist in AcPersonal but still exist in SysModuleUser
            Dim sqlBuilderDeleteSysModuleUserHasNoItem As New System.Text.StringBuilder
            ' Any local user absent from the pulled list is deleted together with its
            ' SysModuleUser rows. Example: local users A, B and C with pulled users A and C
            ' deletes B.
            Dim cmdGetExistAcPersonal As New SmartSQLClientCommand("SELECT Code FROM AcPersonal")
            Dim dtGetExistAcPersonal As DataTable = cmdGetExistAcPersonal.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                For Each rowGEAP As DataRow In dtGetExistAcPersonal.Rows
                    ' GenerateScript turns Code=@Code#s into a filter expression with the value in
                    ' place, which DataTable.Select applies to the pulled table.
                    Dim cmdCodeFilter As New SmartCommand("Code=@Code#s")
                    cmdCodeFilter.SetParameter("Code", rowGEAP("Code").ToString)
                    If dtPosCounterSyncData.Select(cmdCodeFilter.GenerateScript(cmdCodeFilter.SQL)).Length = 0 Then
                        Dim cmdDelete As New SmartCommand("DELETE FROM SysModuleUser Where UserCode=@Code#s ; DELETE FROM AcPersonal WHERE Code=@Code#s")
                        cmdDelete.SetParameter("Code", rowGEAP("Code").ToString)
                        sqlBuilderDeleteSysModuleUserHasNoItem.AppendLine(cmdDelete.GenerateScript(cmdDelete.SQL))
                    End If
                Next

                If sqlBuilderDeleteSysModuleUserHasNoItem.ToString <> String.Empty Then
                    Dim erscTemp As New SmartAccErrMsgList
                    ' All the deletes are sent as one batch, and its errors are copied into
                    ' eRscMaster.
                    erscTemp = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlBuilderDeleteSysModuleUserHasNoItem.ToString).Result

                    If erscTemp.Count > 0 Then
                        eRscMaster.Add(erscTemp.Text)
                    End If
                End If
            End If

        End If

        ' Copies the company's password complexity flag into SysSetting. The UPDATE has no WHERE,
        ' so every SysSetting row gets the value. With several company rows, each is applied in
        ' turn and the last one remains; with none, SysSetting is left unchanged.
        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2021.2 Build 0000" Then
            Dim cmdSelectPasswordComplex As New SmartCommand("SELECT IsEnforcePasswordComplexityForPOSUser From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            cmdSelectPasswordComplex.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtAcCompanySystemSetting As DataTable = cmdSelectPasswordComplex.ExecuteDataTable(eRscMaster)
            For Each row As DataRow In dtAcCompanySystemSetting.Rows
                Dim cmdUpdateSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnforcePasswordComplexityForPOSUser = @IsEnforcePasswordComplexityForPOSUser#s")
                cmdUpdateSysSetting.SetParameter("IsEnforcePasswordComplexityForPOSUser", row("IsEnforcePasswordComplexityForPOSUser").ToString)
                cmdUpdateSysSetting.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        ' The helper repeats this version check itself, so it stays gated wherever it is called
        ' from.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
            Sync_AcCompanySystemSetting_IsEnableCloseCounterMessageOnPOSLogout(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
            Sync_AcPersonalFingerPrint(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))

        ' When errors were collected, the End entry carries their text, so one log entry shows
        ' every failure of the run.
        If eRscMaster.Count > 0 Then
            SmartAccLibrary.SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS User Download", SyncProcessBatchID), "", "")
        Else
            SmartAccLibrary.SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS User Download", SyncProcessBatchID), "", "")
        End If

    End Sub

    ''' <summary>
    ''' Reads the close-counter flag for the POS counter's company from the SmartCommand side and
    ''' writes it to every SysSetting row on the SmartSQLClient side. pbarMaster is not used.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableCloseCounterMessageOnPOSLogout(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnableCloseCounterMessageOnPOSLogout)...")

            ' Separate lists keep a read failure apart from write failures: a failed read is
            ' copied once to erscMaster and no update runs.
            Dim erscOnline As New SmartAccErrMsgList
            Dim erscTemp As New SmartAccErrMsgList

            Dim cmdSelectCloseCounterMessage As New SmartCommand("SELECT IsEnableCloseCounterMessageOnPOSLogout From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            cmdSelectCloseCounterMessage.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtAcCompanySystemSetting As DataTable = cmdSelectCloseCounterMessage.ExecuteDataTable(erscOnline)
            If erscOnline.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnableCloseCounterMessageOnPOSLogout)...")

                For Each row As DataRow In dtAcCompanySystemSetting.Rows
                    Dim cmdUpdateSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableCloseCounterMessageOnPOSLogout = @IsEnableCloseCounterMessageOnPOSLogout#s")
                    cmdUpdateSysSetting.SetParameter("IsEnableCloseCounterMessageOnPOSLogout", row("IsEnableCloseCounterMessageOnPOSLogout").ToString)
                    cmdUpdateSysSetting.ExecuteNonQueryCommandAsync(erscTemp)

                    ' erscTemp is never cleared, so once a write fails, each later row copies the
                    ' whole accumulated text into erscMaster again.
                    If erscTemp.Count > 0 Then
                        erscMaster.Add(erscTemp.Text)
                    End If
                Next
            Else
                erscMaster.Add(erscOnline.Text)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Exchanges fingerprints in both directions. Both reads happen before any write, so rows
    ''' uploaded in the first loop are not read back by the second loop in the same run. A read
    ''' failure leaves erscTemp non-empty, so both loops are skipped and the error stays in the
    ''' local list.
    ''' </summary>
    Private Sub Sync_AcPersonalFingerPrint(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync Finger Print of POS User..."))

            Dim erscTemp As New SmartAccErrMsgList

            ' SelectPOS reads from the SmartSQLClient side and SelectDynaMod from the SmartCommand
            ' side; the first list is uploaded and the second is downloaded.
            Dim cmdSelectPOS As New SmartSQLClientCommand("Exec pfSyncAcPersonalFingerPrintSelectPOS")
            Dim dtCounterData As DataTable = cmdSelectPOS.ExecuteDataTable(erscTemp)

            Dim cmdSelectDynaMod As New SmartCommand("Exec pfSyncAcPersonalFingerPrintSelectDynaMod")
            Dim dtDynaModData As DataTable = cmdSelectDynaMod.ExecuteDataTable(erscTemp)

            If erscTemp.Count = 0 Then

                ' Each counter row is sent to the SmartCommand side and then marked IsSync='Y'
                ' locally by Code and FingerID.
                If dtCounterData.Rows.Count > 0 Then
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))

                    Dim sb As New System.Text.StringBuilder
                    For Each row As DataRow In dtCounterData.Rows
                        Dim spTemplate As String = "EXEC pfSyncAcPersonalFingerPrintAddNewUpdateExistsDynaMod @Code#s, @FingerID#n, @FingerPrint#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n"
                        Dim cmdSync02 As New SmartCommand(spTemplate)
                        With cmdSync02
                            .SetParameter("Code", row("Code").ToString)
                            ' CInt turns FingerID into an integer before it is rendered as text. A
                            ' null FingerID raises an exception here, outside the Try, and that
                            ' exception propagates out of this method.
                            .SetParameter("FingerID", CInt(row("FingerID")).ToString.ToString)
                            .SetParameter("FingerPrint", row("FingerPrint").ToString)
                            .SetParameter("IsActive", row("IsActive").ToString)
                            .SetParameter("CreateBy", row("CreateBy").ToString)
                            .SetParameter("CreateDate", row("CreateDate").ToString)
                            .SetParameter("EditBy", row("EditBy").ToString)
                            ' DateTime.Parse needs a parseable EditDate; an empty value throws
                            ' outside the Try.
                            .SetParameter("EditDate", DateTime.Parse(row("EditDate").ToString))
                            .SetParameter("Stamp", 0)
                        End With

                        ' sb is not cleared, so each pass sends every earlier row's call again
                        ' along with the new one, and the first row's call runs once per row in
                        ' the table.
                        sb.AppendLine(cmdSync02.GenerateScript(cmdSync02.SQL))

                        Try
                            Dim cmdBatchSubmit02 As New SmartCommand(sb.ToString)
                            ' erscBatch holds this batch's errors on their own. They are copied to
                            ' erscTemp, which stops the IsSync marking, and to erscMaster.
                            Dim erscBatch As New SmartAccErrMsgList
                            cmdBatchSubmit02.ExecuteNonQueryCommand(erscBatch)
                            If erscBatch.Count > 0 Then
                                erscTemp.Add(erscBatch.Text)
                                erscMaster.Add(erscBatch.Text)
                            End If

                        Catch ex As Exception
                            erscTemp.Add(ex.ToString)
                            erscMaster.Add(erscTemp.Text)

                        End Try

                        ' A row is marked only while erscTemp is empty. After the first error
                        ' recorded above, no later row is marked as synced during this run.
                        If erscTemp.Count = 0 Then
                            ' The mark uses the same Code and integer FingerID as the upload. Its
                            ' errors go into erscTemp, so they also stop the marking of later
                            ' rows, but they are not copied to erscMaster.
                            Dim cmdUpdateIsSync As New SmartSQLClientCommand("UPDATE AcPersonalFingerPrint SET IsSync = 'Y' WHERE Code = @Code#s AND FingerID = @FingerID#n")
                            cmdUpdateIsSync.SetParameter("Code", row("Code").ToString)
                            cmdUpdateIsSync.SetParameter("FingerID", CInt(row("FingerID")).ToString.ToString)
                            cmdUpdateIsSync.ExecuteNonQueryCommand(erscTemp)

                        End If

                    Next
                End If

                ' Runs even if the upload loop recorded errors, because it checks only the row
                ' count.
                If dtDynaModData.Rows.Count > 0 Then
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))

                    Dim sb As New System.Text.StringBuilder
                    For Each row As DataRow In dtDynaModData.Rows
                        Dim spTemplate As String = "EXEC pfSyncAcPersonalFingerPrintAddNewUpdateExistsPOS @Code#s, @FingerID#n, @FingerPrint#s, @IsActive#s, @IsSync#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t"
                        Dim cmd As New SmartSQLClientCommand(spTemplate)
                        With cmd
                            .SetParameter("Code", row("Code").ToString)
                            .SetParameter("FingerID", CInt(row("FingerID")).ToString.ToString)
                            .SetParameter("FingerPrint", row("FingerPrint").ToString)
                            .SetParameter("IsActive", row("IsActive").ToString)
                            ' Downloaded rows are stored with IsSync='Y', the same flag the upload
                            ' loop sets after a successful send.
                            .SetParameter("IsSync", "Y")
                            .SetParameter("CreateBy", row("CreateBy").ToString)
                            .SetParameter("CreateDate", row("CreateDate").ToString)
                            .SetParameter("EditBy", row("EditBy").ToString)
                            .SetParameter("EditDate", DateTime.Parse(row("EditDate").ToString))
                        End With

                        ' This builder also accumulates, so each pass executes every earlier row's
                        ' call again along with the new one.
                        sb.AppendLine(cmd.GenerateScript(cmd.SQL))

                        Try
                            Dim exec01 As New SmartSQLClientCommand(sb.ToString)
                            ' Errors the command reports go straight into erscMaster; only thrown
                            ' exceptions pass through erscTemp.
                            exec01.ExecuteNonQueryCommand(erscMaster)

                        Catch ex As Exception
                            erscTemp.Add(ex.ToString)
                            erscMaster.Add(erscTemp.Text)

                        End Try

                    Next
                End If

            End If

        End If

    End Sub

End Class
