' Downloads two kinds of POS configuration for the current client socket and applies them on this
' machine, each as a SmartSync subclass driven through its SynchronizeData method.
' SyncPOSReportFormat reads report masters, can first delete old report files by name pattern in
' the target folders, then writes each attached file to its full path and marks the detail row
' only when every write succeeded. SyncPOSSetting, when both installed versions are recent enough,
' reads location company-profile rows and passes each one to a stored procedure through
' SmartSQLClient. Both step a shared progress bar once per row, collect errors in the caller's
' eRscMaster list and write start and end entries to the file log tagged with SyncProcessBatchID.
Imports RemObjects.SDK
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.ClientToolkit
Imports SmartAccLibrary.SmartAcc

Public Class SyncPOSReportFormat
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll is stored in the inherited IsFreshDownloadAll flag; SynchronizeData in this
    ''' class never reads it.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Works row by row: each report master yields its files, which are optionally preceded by
    ''' pattern deletes, written to disk and then confirmed with an update command carrying the
    ''' delete log.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Call SmartFileLogger.Instance.WriteToLog("Start", $"{"POS Report Format Download"} ({SyncProcessBatchID})", "", "")

        ' Each returned row is one report master with its master ID, the detail ID to confirm
        ' later, a Y/N delete flag and a semicolon-separated list of file names to delete.
        Dim LSQLCmdMsel = New SmartCommand("Exec pfSyncAcClientSocketReportMSelect @AcClientSocketID#s")
        LSQLCmdMsel.SetParameter("AcClientSocketID", AcClientSocketID)

        dtServerData = LSQLCmdMsel.ExecuteDataTable(eRscMaster)

        ' The bar is reset and its maximum set to the row count, so one step per row brings it
        ' exactly to full.
        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        ' eRscMaster arrives from the caller, so errors already in it skip every row here, not
        ' just a failed master select.
        If eRscMaster.Count = 0 Then
            For Each LRowData As DataRow In dtServerData.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' DoEvents lets the form repaint between rows, since this loop runs on the thread
                ' that owns the bar.
                System.Windows.Forms.Application.DoEvents()

                Dim eRscDetail As New SmartAccErrMsgList
                ' Collects only delete failures; they are stored with the row through
                ' LastExecuteLog and do not stop the row from being confirmed.
                Dim eRscExecuteLog As New SmartAccErrMsgList
                Dim LAcClientSocketReportMID As String = LRowData("AcClientSocketReportMID").ToString
                ' Only the exact text "Y" turns deletion on; "y", "N" or DBNull all leave existing
                ' files alone.
                Dim LIsDeleteFile As Boolean = LRowData("IsDeleteFile").ToString.Equals("Y")
                ' For example "old.rpt; *.tmp" splits into "old.rpt" and " *.tmp"; the space is
                ' trimmed when each entry is used.
                Dim LFileNameToDelete As String() = LRowData("FileNameToDelete").ToString.Split(";"c)

                Dim dtClientData As DataTable = Nothing
                Dim LSQLCmdFSel = New SmartCommand("Exec pfSyncAcClientSocketReportFileSelect @AcClientSocketID#s, @AcClientSocketReportMID#s")
                LSQLCmdFSel.SetParameter("AcClientSocketID", AcClientSocketID)
                LSQLCmdFSel.SetParameter("AcClientSocketReportMID", LAcClientSocketReportMID)

                dtClientData = LSQLCmdFSel.ExecuteDataTable(eRscDetail)

                ' If the file select fails, this row is skipped. Its errors are copied into
                ' eRscMaster so they reach the end log.
                If eRscDetail.Count = 0 Then
                    If LIsDeleteFile Then
                        ' Folders are gathered from the rows about to be written, so deletes only
                        ' touch folders that this report writes into.
                        Dim lFilePaths As New List(Of String)
                        For Each LRowDataFile As DataRow In dtClientData.Rows
                            Dim lPath As String = System.IO.Path.GetDirectoryName(LRowDataFile("FullFileName").ToString)

                            ' IndexOf compares strings exactly, so two spellings of one folder
                            ' that differ only in case are both kept and searched twice.
                            If lFilePaths.IndexOf(lPath) < 0 Then
                                lFilePaths.Add(lPath)
                            End If
                        Next

                        For Each lPath As String In lFilePaths
                            For Each lFileToDelete As String In LFileNameToDelete
                                ' GetFileName drops any folder part of the entry, so a delete can
                                ' never reach outside the gathered folders.
                                Dim lFileNameOnly As String = System.IO.Path.GetFileName(lFileToDelete.Trim)
                                Dim dii As New System.IO.DirectoryInfo(lPath)
                                ' The name is a search pattern, so wildcards such as "*.tmp" match
                                ' many files; a missing folder gives an empty list instead of an
                                ' exception.
                                Dim LFiles As System.IO.FileInfo() = If(dii.Exists, dii.GetFiles(lFileNameOnly), New System.IO.FileInfo() {})
                                For Each LFile As System.IO.FileInfo In LFiles
                                    Try
                                        ' Deletes run before any write below, so a file matched by
                                        ' a pattern and also shipped in this report is removed and
                                        ' then recreated.
                                        System.IO.File.Delete(LFile.FullName)
                                    Catch ex As Exception
                                        eRscExecuteLog.Add($"Failed to delete {LFile.FullName}. {ex.Message}")
                                    End Try
                                Next
                            Next
                        Next
                    End If

                    ' Each file row is written on its own, so one bad row does not stop the
                    ' others.
                    For Each LRowDataFile As DataRow In dtClientData.Rows
                        Dim lFullFileName As String = LRowDataFile("FullFileName").ToString()

                        Try
                            ' A DBNull attachment fails this cast and is reported through the
                            ' catch below like any other write failure.
                            Dim contentToExport As Byte() = CType(LRowDataFile("FileAttachment"), Byte())
                            Dim size As Long = contentToExport.Length
                            Dim LDirectoryInfo As String = System.IO.Path.GetDirectoryName(lFullFileName)
                            ' CreateDirectory builds every missing level of the path, so deep
                            ' target folders need not exist beforehand.
                            If Not System.IO.Directory.Exists(LDirectoryInfo) Then
                                System.IO.Directory.CreateDirectory(LDirectoryInfo)
                            End If

                            ' FileMode.Create truncates an existing file, so the result is exactly
                            ' the downloaded bytes.
                            Using sw = New System.IO.FileStream(lFullFileName, IO.FileMode.Create, IO.FileAccess.Write)
                                sw.Write(contentToExport, 0, CInt(size))
                                sw.Close()
                                contentToExport = Nothing
                            End Using
                        Catch ex As Exception
                            ' Write failures go to eRscMaster and the loop carries on. The row
                            ' is then not marked below, so the report is sent again.
                            eRscMaster.Add($"Failed to extract/copy file {lFullFileName}{vbCrLf}{ex.Message}")
                            eRscDetail.Add($"Failed to extract/copy file {lFullFileName}{vbCrLf}{ex.Message}")
                        End Try
                    Next

                    ' The detail ID comes from the master row, so one confirmation covers all
                    ' files of this report.
                    Dim LSQLCmdDupdate = New SmartCommand("Exec pfSyncAcClientSocketReportDUpdateExists @AcClientSocketReportDID#s, @LastExecuteLog#s")
                    LSQLCmdDupdate.SetParameter("AcClientSocketReportDID", LRowData("AcClientSocketReportDID").ToString)
                    ' The delete log is sent even when it holds failures; an empty log means every
                    ' matched file was removed.
                    LSQLCmdDupdate.SetParameter("LastExecuteLog", eRscExecuteLog.Text)
                    ' eRscDetail now also holds write errors, so any failed file keeps the row
                    ' unconfirmed while its error is already in eRscMaster.
                    If eRscDetail.Count = 0 Then LSQLCmdDupdate.ExecuteNonQueryCommand(eRscMaster)
                Else
                    eRscMaster.Add(eRscDetail.Text)
                End If
            Next
        End If

        ' The end entry carries every collected error, including those eRscMaster held before this
        ' call.
        If eRscMaster.Count > 0 Then
            Call SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Report Format Download"} ({SyncProcessBatchID})", "", "")
        Else
            Call SmartFileLogger.Instance.WriteToLog("End", $"{"POS Report Format Download"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub
End Class

Public Class SyncPOSSetting
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Does nothing unless both the POS and the DynaMod versions reach the 2024.2 release.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Versions are compared as plain text, which follows release order only while every part
        ' keeps the same digit count.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And
        SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
            Call DoSyncSysCompanyProfile(pbarMaster, eRscMaster)
        End If
    End Sub

    Private Sub DoSyncSysCompanyProfile(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Call SmartFileLogger.Instance.WriteToLog("Start", $"{"POS Setting Download"} ({SyncProcessBatchID})", "", "")

        ' The location ID returned here limits the download to the profile rows for this counter's
        ' location.
        Dim LAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        Dim LSQLCmdMsel = New SmartCommand("Exec pfSyncAcLocationSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        LSQLCmdMsel.SetParameter("AcLocationID", LAcLocationID)
        LSQLCmdMsel.SetParameter("AcClientSocketID", AcClientSocketID)

        ' "N" asks for every location row, "Y" only for rows flagged as changed.
        If FIsFreshDownloadAll Then
            LSQLCmdMsel.SetParameter("IsUpdateOnly", "N")
        Else
            LSQLCmdMsel.SetParameter("IsUpdateOnly", "Y")
        End If

        Dim LDTServerData As DataTable = LSQLCmdMsel.ExecuteDataTable(eRscMaster)

        Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, LDTServerData.Rows.Count)

        ' Unlike the report download, this loop runs even when eRscMaster already holds errors.
        For Each LRowData As DataRow In LDTServerData.Rows
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            ' A new command per row keeps the parameters of one row from carrying into the next.
            Dim lSQLCmd As New SqlCommand
            lSQLCmd.CommandType = CommandType.StoredProcedure
            lSQLCmd.CommandText = "pfSyncSysCompanyProfileAddNewUpdateExists"
            ' 120 seconds per row gives the profile procedure more time than the default timeout.
            lSQLCmd.CommandTimeout = 120

            ' Using disposes the command at the end of each row, even when the call throws.
            Using lSQLCmd
                ' Each parameter takes the column of the same name, so a renamed column throws
                ' here and stops the remaining rows.
                lSQLCmd.Parameters.Add("@LocationCompanyName", SqlDbType.NVarChar).Value = LRowData("LocationCompanyName").ToString
                lSQLCmd.Parameters.Add("@LocationRegistrationNo", SqlDbType.NVarChar).Value = LRowData("LocationRegistrationNo").ToString
                lSQLCmd.Parameters.Add("@LocationTaxGstRegistrationNo", SqlDbType.NVarChar).Value = LRowData("LocationTaxGstRegistrationNo").ToString
                lSQLCmd.Parameters.Add("@LocationTaxSVTRegistrationNo", SqlDbType.NVarChar).Value = LRowData("LocationTaxSVTRegistrationNo").ToString
                lSQLCmd.Parameters.Add("@LocationTaxSLTRegistrationNo", SqlDbType.NVarChar).Value = LRowData("LocationTaxSLTRegistrationNo").ToString
                lSQLCmd.Parameters.Add("@Phone1", SqlDbType.NVarChar).Value = LRowData("Phone1").ToString
                lSQLCmd.Parameters.Add("@Fax", SqlDbType.NVarChar).Value = LRowData("Fax").ToString
                lSQLCmd.Parameters.Add("@Address1", SqlDbType.NVarChar).Value = LRowData("Address1").ToString
                lSQLCmd.Parameters.Add("@Address2", SqlDbType.NVarChar).Value = LRowData("Address2").ToString
                lSQLCmd.Parameters.Add("@Address3", SqlDbType.NVarChar).Value = LRowData("Address3").ToString
                lSQLCmd.Parameters.Add("@Address4", SqlDbType.NVarChar).Value = LRowData("Address4").ToString
                lSQLCmd.Parameters.Add("@POSReceiptText01", SqlDbType.NVarChar).Value = LRowData("POSReceiptText01").ToString
                lSQLCmd.Parameters.Add("@POSReceiptText02", SqlDbType.NVarChar).Value = LRowData("POSReceiptText02").ToString
                lSQLCmd.Parameters.Add("@POSReceiptText03", SqlDbType.NVarChar).Value = LRowData("POSReceiptText03").ToString
                lSQLCmd.Parameters.Add("@AreaManager", SqlDbType.NVarChar).Value = LRowData("AreaManager").ToString
                lSQLCmd.Parameters.Add("@BranchManager", SqlDbType.NVarChar).Value = LRowData("BranchManager").ToString
                ' Convert.ToDecimal throws on DBNull, so a missing value is sent as DBNull
                ' instead. Text columns use ToString, which turns DBNull into an empty string.
                lSQLCmd.Parameters.Add("@Latitude", SqlDbType.Decimal).Value = If(IsDBNull(LRowData("Latitude")), DBNull.Value, CObj(Convert.ToDecimal(LRowData("Latitude"))))
                lSQLCmd.Parameters.Add("@Longitude", SqlDbType.Decimal).Value = If(IsDBNull(LRowData("Longitude")), DBNull.Value, CObj(Convert.ToDecimal(LRowData("Longitude"))))
                lSQLCmd.Parameters.Add("@LocationGPSUrl", SqlDbType.NVarChar).Value = LRowData("LocationGPSUrl").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegName", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegName").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegTIN", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegTIN").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegNumber", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegNumber").ToString
                lSQLCmd.Parameters.Add("@EInvoiceIsMalaysian", SqlDbType.NVarChar).Value = LRowData("EInvoiceIsMalaysian").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegType", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegType").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegNumber_NRIC", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegNumber_NRIC").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegNumber_PASSPORT", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegNumber_PASSPORT").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegNumber_BRN", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegNumber_BRN").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegNumber_ARMY", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegNumber_ARMY").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegSSTNumber", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegSSTNumber").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegTourismTaxRegNumber", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegTourismTaxRegNumber").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegEmail", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegEmail").ToString
                lSQLCmd.Parameters.Add("@AcEInvoiceSupplierMSICID", SqlDbType.NVarChar).Value = LRowData("AcEInvoiceSupplierMSICID").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegBusinessActivityDescription", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegBusinessActivityDescription").ToString
                lSQLCmd.Parameters.Add("@EInvoiceRegContactNumber", SqlDbType.NVarChar).Value = LRowData("EInvoiceRegContactNumber").ToString
                lSQLCmd.Parameters.Add("@EInvoiceAddressLine0", SqlDbType.NVarChar).Value = LRowData("EInvoiceAddressLine0").ToString
                lSQLCmd.Parameters.Add("@EInvoiceAddressLine1", SqlDbType.NVarChar).Value = LRowData("EInvoiceAddressLine1").ToString
                lSQLCmd.Parameters.Add("@EInvoiceAddressLine2", SqlDbType.NVarChar).Value = LRowData("EInvoiceAddressLine2").ToString
                lSQLCmd.Parameters.Add("@EInvoiceAddressPostalZone", SqlDbType.NVarChar).Value = LRowData("EInvoiceAddressPostalZone").ToString
                lSQLCmd.Parameters.Add("@EInvoiceAddressCityName", SqlDbType.NVarChar).Value = LRowData("EInvoiceAddressCityName").ToString
                lSQLCmd.Parameters.Add("@AcEInvoiceAddressStateID", SqlDbType.NVarChar).Value = LRowData("AcEInvoiceAddressStateID").ToString
                lSQLCmd.Parameters.Add("@AcEInvoiceAddressCountryID", SqlDbType.NVarChar).Value = LRowData("AcEInvoiceAddressCountryID").ToString
                lSQLCmd.Parameters.Add("@EInvoiceIsEnableSelfServicePortal", SqlDbType.NVarChar).Value = LRowData("EInvoiceIsEnableSelfServicePortal").ToString
                lSQLCmd.Parameters.Add("@EInvoiceSelfServicePortalUrl", SqlDbType.NVarChar).Value = LRowData("EInvoiceSelfServicePortalUrl").ToString
                lSQLCmd.Parameters.Add("@EInvoiceSEPTenantID", SqlDbType.NVarChar).Value = LRowData("EInvoiceSEPTenantID").ToString
                lSQLCmd.Parameters.Add("@EInvoiceSEPDynaModConfigurationID", SqlDbType.NVarChar).Value = LRowData("EInvoiceSEPDynaModConfigurationID").ToString
                lSQLCmd.Parameters.Add("@IsDownloadToPOS", SqlDbType.NVarChar).Value = LRowData("IsDownloadToPOS").ToString

                ' Three cases: both versions at 2024.4 or later send the row's values; a 2024.4
                ' POS with an older DynaMod sends "2" and an empty key; an older POS sends neither
                ' parameter.
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" And
                SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.4 Build 0000 Hotfix 0000" Then
                    lSQLCmd.Parameters.Add("@EInvoiceSEPSubmitPlatformVersion", SqlDbType.NVarChar).Value = LRowData("EInvoiceSEPSubmitPlatformVersion").ToString
                    lSQLCmd.Parameters.Add("@EInvoiceSEPQRPrivateKey", SqlDbType.NVarChar).Value = LRowData("EInvoiceSEPQRPrivateKey").ToString
                ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" And
                SmartUpdaterInfo.Instance.DynaModVersionWithHotfix < "2024.4 Build 0000 Hotfix 0000" Then
                    lSQLCmd.Parameters.Add("@EInvoiceSEPSubmitPlatformVersion", SqlDbType.NVarChar).Value = "2"
                    lSQLCmd.Parameters.Add("@EInvoiceSEPQRPrivateKey", SqlDbType.NVarChar).Value = String.Empty
                End If

                Dim lErrorMsgList As New SmartAccErrMsgList
                ' Result blocks this thread until the call finishes, so rows are applied one at a
                ' time in order.
                lErrorMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lSQLCmd).Result
                ' A failed row only adds its errors; the loop moves on to the next location.
                If lErrorMsgList.Count > 0 Then
                    eRscMaster.Add(lErrorMsgList.Text)
                End If
            End Using
        Next

        ' As in the report download, the end entry lists every error gathered so far, whatever its
        ' source.
        If eRscMaster.Count > 0 Then
            Call SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Setting Download"} ({SyncProcessBatchID})", "", "")
        Else
            Call SmartFileLogger.Instance.WriteToLog("End", $"{"POS Setting Download"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub
End Class
