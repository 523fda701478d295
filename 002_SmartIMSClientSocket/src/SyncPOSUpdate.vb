Option Strict Off
Imports SmartAccLibrary
Imports System.ComponentModel
Imports ComponentSoft.Compression
Imports ComponentSoft.IO
Imports RemObjects.DataAbstract
Imports DevExpress.XtraEditors
Imports System.Text

''' <summary>
''' Drives a resumable, multi-step update of the POS product and then of the client socket program.
''' Each pending request row is carried forward one stage at a time, and every stage's outcome is
''' written as Y/N flags and a ProcessStage text to two stores: the one reached through SmartCommand
''' and the one reached through SmartSQLClient. Controls passed in from the caller are kept in
''' fields so the FTP progress event can update them.
''' </summary>
Public Class SyncPOSUpdate : Inherits SmartSync
    ''' <summary>
    ''' Stores the caller's choice in the inherited IsFreshDownloadAll member; nothing in this class
    ''' reads it, so any effect comes from SmartSync.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point for one synchronization run. It first keeps the six file-transfer controls in
    ''' fields, because FtpClient_Progress fires outside this call's parameter list and can only
    ''' reach them that way. It then hands the master progress bar, status label and error list to
    ''' one of the two step runners.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList, pbarFileDownloadProgress As ProgressBarControl, lblFileSizeValue As LabelControl, lblFileReceivedValue As LabelControl, lblFileRemainingValue As LabelControl, lblFileDownloadSpeedValue As LabelControl, lblFileEstimatedTimeValue As LabelControl)
        ' These assignments must happen before either runner starts a download; otherwise
        ' FtpClient_Progress would work with Nothing references and its swallowed exceptions would
        ' hide every progress update.
        pbarFileDownloadProgress_Reference = pbarFileDownloadProgress
        lblFileSizeValue_Reference = lblFileSizeValue
        lblFileReceivedValue_Reference = lblFileReceivedValue
        lblFileRemainingValue_Reference = lblFileRemainingValue
        lblFileDownloadSpeedValue_Reference = lblFileDownloadSpeedValue
        lblFileEstimatedTimeValue_Reference = lblFileEstimatedTimeValue
        ' POSVersion is compared as a string, character by character, not as a version number. A
        ' value that sorts at or before "2021.3 Build 0140" goes to SyncPOSUpdate_V1, and anything
        ' sorting after it goes to SyncPOSUpdate_V2. For example, "2021.2 Build 0999" sorts lower
        ' because '2' < '3' at the sixth character.
        If SmartUpdaterInfo.Instance.POSVersion <= "2021.3 Build 0140" Then
            SyncPOSUpdate_V1(pbarMaster, lblProgressStatus, eRscMaster)
        Else
            SyncPOSUpdate_V2(pbarMaster, lblProgressStatus, eRscMaster)
        End If
    End Sub

    ''' <summary>
    ''' Walks every request row returned for this client socket and pushes each one through nine
    ''' gated steps: copy the request, record product info before the update, download and unzip the
    ''' POS package, take over the POS update result, record product info after the update, mark the
    ''' client socket for update, download and unzip it, hand over to the transfer program, and mark
    ''' the whole request done. Each step runs only if the previous step's flag is true and its own
    ''' completion flag is not, so a request interrupted midway resumes at the first unfinished step
    ''' on the next run.
    ''' </summary>
    Private Sub SyncPOSUpdate_V1(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim dr As DataRow
        Dim i As Integer
        Dim strAcClientSocketPOSUpdateDID As String
        Dim strAcClientSocketPOSUpdateMID As String
        Dim strFTPPathPOSUpdate_TouchPOS As String, strFTPPathPOSUpdate_TouchFnB As String
        Dim strFTPPathClientSocket_x86 As String, strFTPPathClientSocket_x64 As String
        ' Each Boolean mirrors one Y/N column of the request row. Later steps read these locals
        ' rather than the row, so a step that finishes in this pass can switch on the next step
        ' within the same pass.
        Dim blnIsUpdateProcessInitiated As Boolean, blnIsUploadProductInfoBeforeRequired As Boolean, blnIsUploadProductInfoBeforeComplete As Boolean
        Dim blnIsDownloadFileRequired As Boolean, blnIsDownloadFileComplete As Boolean, blnIsReadyForPOSToUpdate As Boolean, blnIsPOSUpdateComplete As Boolean
        Dim blnIsReadyForUploadProductInfoAfterRequired As Boolean, blnIsUploadProductInfoAfterComplete As Boolean, blnIsReadyForDownloadClientSocketFileRequired As Boolean
        Dim blnIsClientSocketRequiredToUpdate As Boolean
        Dim blnIsDownloadClientSocketFileComplete As Boolean, blnIsReadyForClientSocketToUpdate As Boolean, blnIsClientSocketUpdateComplete As Boolean
        Dim blnIsUpdateProcessComplete As Boolean
        ' The batch id ties this Start entry to the matching End entry written after the loop.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID))
        '------------------------------------------------------------------------------------------
        'This function will move whatever the raw data from AcClientSocketPOSUpdateM & AcClientSocketPOSUpdateD from GES to POS.
        'Beside that, AcClientSocket related tables will be created if they don't already exist in POS.
        '------------------------------------------------------------------------------------------
        SmartUpdaterInfo.CreateClientSocketPOSUpdateToPOSDB()

        ' The stored procedure returns the request rows for this client socket. The order of these
        ' rows matters, because only the first row that is not yet initiated is allowed to proceed
        ' (see the i > 1 check).
        Dim cmdServerData As New SmartCommand("Exec pfSyncAcClientSocketPOSUpdateMSelect @AcClientSocketID#s")
        cmdServerData.SetParameter("AcClientSocketID", AcClientSocketID)
        ' dtServerData is an inherited field, so the row set stays reachable after this method
        ' returns. If ExecuteDataTable fails, the error goes into eRscMaster.
        dtServerData = cmdServerData.ExecuteDataTable(eRscMaster)

        ' i counts rows as they are visited. It is incremented before the skip test, so the first
        ' row has i = 1.
        i = 0
        ' The master bar is reset to 0 of 9 before any row is processed. Each step below then sets
        ' its own position from 1 to 9, giving one full sweep of the bar per request row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        ' The sync runs on the calling thread, so DoEvents lets the form repaint the new bar and
        ' label text before the next blocking database or FTP call.
        Application.DoEvents()
        ' A single Try surrounds the whole loop. Any exception not caught by an inner handler (a
        ' failed query, a missing column, an FTP error) stops processing of this row and of all
        ' remaining rows, and only its message is added to eRscMaster.
        Try
            ' Each row is one request detail (a D record) joined with the FTP paths it needs. The
            ' flags in the row are a snapshot taken when the procedure ran; the UPDATE statements
            ' below do not refresh dr.
            For Each dr In dtServerData.Rows
                'STEP 1 STARTER First!!!
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 1 of 9..."))
                Application.DoEvents()
                ' i is incremented for every row, including rows that were already initiated
                ' earlier. Therefore the i > 1 skip only affects rows that are new in this run and
                ' not first in the result set.
                i = i + 1
                ' The detail id is the key for every UPDATE in the steps below, on both stores.
                strAcClientSocketPOSUpdateDID = dr("AcClientSocketPOSUpdateDID").ToString
                ' The master id is only filled in step 0, after the master row is found. For
                ' already-initiated rows it stays empty because nothing below needs it.
                strAcClientSocketPOSUpdateMID = String.Empty
                strFTPPathPOSUpdate_TouchPOS = dr("FTPPathTouchPOS").ToString
                strFTPPathPOSUpdate_TouchFnB = dr("FTPPathTouchFNB").ToString
                strFTPPathClientSocket_x86 = dr("FTPPathClientSocket").ToString
                strFTPPathClientSocket_x64 = dr("FTPPathClientSocketX64").ToString

                ' ToString.Equals("Y") turns a DBNull or any value other than exactly "Y" into
                ' False, so a null flag counts as "not done".
                blnIsUpdateProcessInitiated = dr("IsUpdateProcessInitiated").ToString.Equals("Y")
                blnIsUploadProductInfoBeforeRequired = dr("IsReadyForUploadProductInfoBefore").ToString.Equals("Y")
                'Step 0: First copy header and detail data from GES to POS --- begin
                If blnIsUpdateProcessInitiated = False Then
                    ' Looks up the master (M) record that owns this detail id through
                    ' SmartCommand. The EXISTS clause returns at most the one master row linked to
                    ' this detail.
                    Dim cmd As SmartCommand = New SmartCommand("SELECT a.* FROM AcClientSocketPOSUpdateM a WHERE EXISTS (SELECT 1 FROM AcClientSocketPOSUpdateD x WHERE x.AcClientSocketPOSUpdateMID = a.AcClientSocketPOSUpdateMID AND x.AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s)")
                    cmd.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    Dim dt1 = cmd.ExecuteDataTable(eRscMaster)
                    Dim dr1 As DataRow = Nothing
                    ' If no master row comes back, dr1 stays Nothing and
                    ' strAcClientSocketPOSUpdateMID stays empty. The copy below then starts from
                    ' an empty source row.
                    If dt1.Rows.Count > 0 Then
                        dr1 = dt1.Rows(0)
                        strAcClientSocketPOSUpdateMID = dr1("AcClientSocketPOSUpdateMID").ToString
                    End If

                    ' Only one new request is started per run. Every later row that is not yet
                    ' initiated is closed as Skipped with IsUpdateProcessComplete = 'Y', so it
                    ' will not be offered again. Rows that are already in progress bypass this
                    ' block and carry on regardless of i.
                    If i > 1 Then
                        Dim strSQL As String = "UPDATE AcClientSocketPOSUpdateD SET IsUpdateProcessComplete = 'Y', ProcessStage = 'Skipped', ProcessLog='Skipped due to old request.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSkip As SmartCommand = New SmartCommand(strSQL)
                        cmdSkip.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSkip.ExecuteNonQueryCommand(eRscMaster)

                        ' The same skip statement is applied to the SmartSQLClient store so both
                        ' copies of the detail row agree.
                        Dim cmdSkipGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSQL)
                        cmdSkipGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSkipGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Continue For leaves this row before any of steps 2 to 9 run.
                        Continue For
                    End If

                    ' Fetches the full detail row through SmartCommand. This row becomes the
                    ' source of the copy into the SmartSQLClient store.
                    Dim cmdD As SmartCommand = New SmartCommand("SELECT * FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                    cmdD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    Dim dtD = cmdD.ExecuteDataTable(eRscMaster)
                    Dim drD As DataRow = Nothing
                    If dtD.Rows.Count > 0 Then
                        drD = dtD.Rows(0)
                    End If

                    'Delete old same request
                    Dim strSqlDeleteOldSame As StringBuilder = New StringBuilder()
                    ' Both statements go out as one batch. They remove any earlier copy of this
                    ' same detail and master from the SmartSQLClient store, so the inserts below
                    ' do not collide with rows left behind by an earlier attempt.
                    strSqlDeleteOldSame.AppendLine("DELETE AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                    strSqlDeleteOldSame.AppendLine("DELETE AcClientSocketPOSUpdateM WHERE AcClientSocketPOSUpdateMID = @AcClientSocketPOSUpdateMID#s")
                    ' With an empty MID (no master found), the second DELETE is still sent, using
                    ' the empty value as the key.
                    Dim cmdDeleteOldGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDeleteOldSame.ToString)
                    cmdDeleteOldGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdDeleteOldGES.SetParameter("AcClientSocketPOSUpdateMID", strAcClientSocketPOSUpdateMID)
                    cmdDeleteOldGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    'Copy data from GES to POS
                    Dim strSQLM As String = "SELECT * FROM AcClientSocketPOSUpdateM WHERE 1 = 2"
                    ' "WHERE 1 = 2" returns no rows but does return the table's column schema.
                    ' Fill then gives an empty DataTable shaped like AcClientSocketPOSUpdateM,
                    ' which is all the command builder needs to generate its INSERT.
                    Dim daM As New SqlClient.SqlDataAdapter(strSQLM, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim dsMasterM As New DataSet
                    daM.Fill(dsMasterM, "AcClientSocketPOSUpdateM")
                    ' SqlCommandBuilder derives the INSERT and UPDATE statements from the
                    ' adapter's SELECT. Only the insert is used here, because the single new row
                    ' has the Added state.
                    Dim cbM As New SqlClient.SqlCommandBuilder(daM)
                    daM.InsertCommand = cbM.GetInsertCommand()
                    daM.UpdateCommand = cbM.GetUpdateCommand()
                    Dim drMasterM As DataRow = dsMasterM.Tables("AcClientSocketPOSUpdateM").NewRow()
                    ' Fills the new row from the master fetched above. The helper's name says only
                    ' columns that exist in both rows are copied; its code is not part of this
                    ' class.
                    SmartLib.DBCopyDataRowToDataRowWithColumnExists(dr1, drMasterM)
                    dsMasterM.Tables("AcClientSocketPOSUpdateM").Rows.Add(drMasterM)
                    ' Update sends one INSERT for the added row to the SmartSQLClient store.
                    daM.Update(dsMasterM, "AcClientSocketPOSUpdateM")

                    Dim strSQLD As String = "SELECT * FROM AcClientSocketPOSUpdateD WHERE 1 = 2"
                    Dim daD As New SqlClient.SqlDataAdapter(strSQLD, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim dsMasterD As New DataSet
                    daD.Fill(dsMasterD, "AcClientSocketPOSUpdateD")
                    Dim cbD As New SqlClient.SqlCommandBuilder(daD)
                    daD.InsertCommand = cbD.GetInsertCommand()
                    daD.UpdateCommand = cbD.GetUpdateCommand()
                    Dim drMasterD As DataRow = dsMasterD.Tables("AcClientSocketPOSUpdateD").NewRow()
                    ' The detail row is copied the same way as the master. drD is Nothing if the
                    ' detail lookup returned no rows.
                    SmartLib.DBCopyDataRowToDataRowWithColumnExists(drD, drMasterD)
                    dsMasterD.Tables("AcClientSocketPOSUpdateD").Rows.Add(drMasterD)
                    daD.Update(dsMasterD, "AcClientSocketPOSUpdateD")

                    ' Marks step 1 finished and sets IsReadyForUploadProductInfoBefore, the flag
                    ' that step 2 waits for on later runs.
                    Dim strSqlStep1Complete As String = "UPDATE AcClientSocketPOSUpdateD SET IsUpdateProcessInitiated = 'Y', IsReadyForUploadProductInfoBefore ='Y', ProcessStage = 'STEP 1 Done' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdStep1Complete As SmartCommand = New SmartCommand(strSqlStep1Complete)
                    cmdStep1Complete.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdStep1Complete.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdStep1CompleteGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlStep1Complete)
                    cmdStep1CompleteGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdStep1CompleteGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Setting the locals here lets step 2 run in this same pass, even though dr
                    ' still holds the old 'N' values.
                    blnIsUpdateProcessInitiated = True
                    blnIsUploadProductInfoBeforeRequired = True
                End If
                'Step 0: First copy header and detail data from GES to POS --- end

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 2)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 2 of 9..."))
                Application.DoEvents()
                ' For rows already past step 1, these values from dr decide whether step 2 still
                ' has work to do and whether step 3 may start.
                blnIsUploadProductInfoBeforeComplete = dr("IsUploadProductInfoBeforeComplete").ToString.Equals("Y")
                blnIsDownloadFileRequired = dr("IsReadyForDownloadFile").ToString.Equals("Y")
                'STEP 2:
                If blnIsUploadProductInfoBeforeRequired = True And blnIsUploadProductInfoBeforeComplete = False Then
                    'Upload Before Product Info to GES
                    Dim sql As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' The product name is taken from the AcSmartUpdater row with the highest
                    ' ProductVersion. Because ORDER BY works on the column's own type, a text
                    ' column is ordered alphabetically.
                    Dim cmdProductInfo As New SqlClient.SqlCommand(sql, SmartSQLClient.Instance.SmartSQLClientConnection)

                    Dim strSQL As String = "SELECT * FROM Sysparam"
                    Dim da As New SqlClient.SqlDataAdapter(strSQL, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As New DataSet
                    ' Only the first Sysparam row is used. Its ParamValue serves as the product
                    ' version and its UpgradeDate as the upgrade date.
                    da.Fill(ds, "Sysparam")
                    Dim dataRow As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        dataRow = ds.Tables("Sysparam").Rows(0)
                    End If

                    ' Convert.ToString turns a Nothing result (no AcSmartUpdater rows) into an
                    ' empty string, so strProductName is never Nothing here.
                    Dim strProductName As String = Convert.ToString(cmdProductInfo.ExecuteScalar())
                    Dim strProductVersionBefore As String = String.Empty
                    ' 1 Jan 1899 and empty strings are the values written when Sysparam has no
                    ' rows.
                    Dim dtProductUpgradeDateBefore As Date = New Date(1899, 1, 1)
                    Dim strClientSocketVersionBefore As String = String.Empty
                    If dataRow IsNot Nothing Then
                        strProductVersionBefore = dataRow("ParamValue").ToString
                        dtProductUpgradeDateBefore = Convert.ToDateTime(dataRow("UpgradeDate"))
                        ' The "before" client socket version is the fixed text "2024.3 Build
                        ' 0008". It is written only when a Sysparam row exists, and is empty
                        ' otherwise.
                        strClientSocketVersionBefore = "2024.3 Build 0008"
                    End If
                    Dim blnIsProductCoverProPackInvalid As Boolean = False
                    ' The flag is set to True straight after being declared False. As a result the
                    ' If below always runs, the serial key sent is always empty, and the cover
                    ' expiry is always the fixed 1 Jan 3000.
                    blnIsProductCoverProPackInvalid = True
                    Dim dtProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim strProductSerialKey As String = "EVALUATION"
                    Dim strProductCoverSerialKey As String = String.Empty
                    If blnIsProductCoverProPackInvalid = True Then
                        strProductSerialKey = String.Empty
                    End If

                    ' One statement completes step 2 and opens step 3 through
                    ' IsReadyForDownloadFile = 'Y'. It also records the product's state before the
                    ' update. The suffixes #s, #t and #d after parameter names are passed through
                    ' to SmartCommand and SmartSQLClientCommand unchanged.
                    Dim strSqlUpdateD As String = "UPDATE AcClientSocketPOSUpdateD SET IsUploadProductInfoBeforeComplete = 'Y', IsReadyForDownloadFile = 'Y', ProcessStage = 'STEP 2 Done', ProductName = @ProductName#s, ProductVersionBefore = @ProductVersionBefore#s, ProductUpgradeDateBefore = @ProductUpgradeDateBefore#t, ClientSocketVersionBefore = @ClientSocketVersionBefore#s, ProductCoverExpiryDate = @ProductCoverExpiryDate#d, ProductSerialKey = @ProductSerialKey#s, ProductCoverSerialKey = @ProductCoverSerialKey#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdD As SmartCommand = New SmartCommand(strSqlUpdateD)
                    cmdD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdD.SetParameter("ProductName", strProductName)
                    cmdD.SetParameter("ProductVersionBefore", strProductVersionBefore)
                    cmdD.SetParameter("ProductUpgradeDateBefore", dtProductUpgradeDateBefore)
                    cmdD.SetParameter("ClientSocketVersionBefore", strClientSocketVersionBefore)
                    cmdD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdD.ExecuteNonQueryCommand(eRscMaster)

                    ' The identical statement and values are sent to the SmartSQLClient store. The
                    ' two stores are updated independently, so a failure on one side does not undo
                    ' the other.
                    Dim cmdGESD As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateD)
                    cmdGESD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGESD.SetParameter("ProductName", strProductName)
                    cmdGESD.SetParameter("ProductVersionBefore", strProductVersionBefore)
                    cmdGESD.SetParameter("ProductUpgradeDateBefore", dtProductUpgradeDateBefore)
                    cmdGESD.SetParameter("ClientSocketVersionBefore", strClientSocketVersionBefore)
                    cmdGESD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdGESD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdGESD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdGESD.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Lets step 3 start in this pass.
                    blnIsDownloadFileRequired = True

                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 3)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 3 of 9..."))
                Application.DoEvents()
                ' blnIsReadyForPOSToUpdate starts from the stored flag. Step 3 raises it only
                ' after a successful download and extraction.
                blnIsDownloadFileComplete = dr("IsDownloadFileComplete").ToString.Equals("Y")
                blnIsReadyForPOSToUpdate = dr("IsReadyForPOSToUpdate").ToString.Equals("Y")
                'STEP 3: Download file
                If blnIsDownloadFileRequired = True And blnIsDownloadFileComplete = False Then

                    ' Built-in connection values are filled in first. They are used only when the
                    ' embedded dataset has no matching column, because ReadFtpSetting overwrites
                    ' each field it finds.
                    Dim ftpInfo As New SmartFtpConnectionInfo
                    With ftpInfo
                        .FtpServerAddress = "10.200.0.5"
                        .FtpServerPort = 21
                        .FtpServerUserName = "ftpuser"
                        .FtpServerPassword = "<FTP_PASSWORD>"
                    End With
                    ' Must run after the defaults above and before Connect.
                    ReadFtpSetting(ftpInfo)

                    ' A new client is created for every download. Because the field is declared
                    ' WithEvents, assigning it hooks FtpClient_Progress to the new instance, and
                    ' the old instance's handler is unhooked.
                    FtpClient = New Atp.Net.Ftp
                    ' A value of 0 is given for both speed limits.
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0
                    FtpClient.Passive = True
                    ' The timeout is in milliseconds: 180000 ms is 3 minutes.
                    FtpClient.Timeout = 180000
                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600
                    ' Binary mode keeps the zip bytes unchanged in transit.
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    FtpClient.Encoding = Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    ' Connect and Authenticate throw on failure. That exception reaches the outer
                    ' Catch and stops the run.
                    FtpClient.Connect(ftpInfo.FtpServerAddress, ftpInfo.FtpServerPort)
                    FtpClient.Authenticate(ftpInfo.FtpServerUserName, ftpInfo.FtpServerPassword)
                    Dim sqlProductName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    Dim cmdProductName = New SqlClient.SqlCommand(sqlProductName, SmartSQLClient.Instance.SmartSQLClientConnection)
                    ' The product name is read again here rather than reused from step 2, because
                    ' step 2 may have been finished on an earlier run.
                    Dim strProductName As String = Convert.ToString(cmdProductName.ExecuteScalar)
                    Dim strPath As String = String.Empty
                    ' Downloads are cached under "Offline Updates\Upgrade" next to the executable.
                    ' A partly downloaded file that remains here is what ResumeDownloadFile
                    ' continues from.
                    Dim strCachePath As String = IO.Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If IO.Directory.Exists(strCachePath) = False Then
                        IO.Directory.CreateDirectory(strCachePath)
                    End If
                    Dim lngSize As Long = 0

                    ' The FTP path is chosen by product name, ignoring case. TOUCHPOS and
                    ' TOUCHPOS_CARING both use the TouchPOS path, TOUCHFNB uses the TouchFnB path,
                    ' and any other name leaves strPath empty.
                    If strProductName.ToUpper.Equals("TOUCHPOS") Then strPath = strFTPPathPOSUpdate_TouchPOS
                    If strProductName.ToUpper.Equals("TOUCHFNB") Then strPath = strFTPPathPOSUpdate_TouchFnB
                    If strProductName.ToUpper.Equals("TOUCHPOS_CARING") Then strPath = strFTPPathPOSUpdate_TouchPOS

                    ' The local file keeps the remote file name. For a remote path ending in
                    ' "Update.zip", the file is saved as "<startup>\Offline
                    ' Updates\Upgrade\Update.zip".
                    Dim strDownloadedFilename As String = IO.Path.GetFileName(strPath)
                    Dim strFinalDestination As String = IO.Path.Combine(strCachePath, strDownloadedFilename)
                    ' The remote size is saved to a field so FtpClient_Progress can work out the
                    ' bytes still remaining. It is also shown straight away in the file size
                    ' label.
                    _remoteFileSize = FtpClient.GetFileLength(strPath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))
                    ' The size of any earlier partial file is the resume offset. The progress
                    ' handler adds it to the bytes transferred, so the displayed totals cover the
                    ' whole file rather than only this session's part.
                    Dim ifo As New IO.FileInfo(strFinalDestination)
                    If (ifo.Exists) Then
                        _localDownloadedFileSize = ifo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If
                    ' Stage 3.1 records the start time and the local path. Step 8 later derives
                    ' the extraction folder from the stored DownloadClientSocketFileName in the
                    ' same way; for the POS file, DownloadedFileName is stored.
                    Dim strSqlDetailDownloadStartTime As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 3.1', DownloadFileStartTime = @DownloadFileStartTime#t, DownloadedFileName = @DownloadedFileName#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdSetDetailDownloadStartTime As SmartCommand = New SmartCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadFileStartTime", Now)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadedFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTime.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdSetDetailDownloadStartTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadFileStartTime", Now)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadedFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Downloading POS file..."))
                    ' Continues the transfer from the end of the local file and returns a size. A
                    ' return of -1 is handled as a failed transfer below.
                    lngSize = FtpClient.ResumeDownloadFile(strPath, strFinalDestination)
                    ' On -1 the local file is deleted, so the next run starts from byte 0 instead
                    ' of resuming from a damaged file. The step flags are left unchanged, so this
                    ' row retries step 3 on the next run.
                    If lngSize = -1 Then
                        If IO.File.Exists(strFinalDestination) Then
                            Try
                                IO.File.Delete(strFinalDestination)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf lngSize = -1 Then
                        'Do nothing, already downloaded
                    Else
                        ' Stage 3.2 records the download end time and "Extracting file..." before
                        ' extraction starts. A failure during extraction therefore leaves the row
                        ' showing this stage.
                        Dim strSqlDetailDownloadEndTime = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 3.2', DownloadFileEndTime = @DownloadFileEndTime#t, ProcessLog='Extracting file...' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadEndTime As SmartCommand = New SmartCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTime.SetParameter("DownloadFileEndTime", Now)
                        cmdSetDetailDownloadEndTime.ExecuteNonQueryCommand(eRscMaster)
                        Dim cmdSetDetailDownloadEndTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("DownloadFileEndTime", Now)
                        cmdSetDetailDownloadEndTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Waits 3 seconds on the calling thread before opening the zip. The UI
                        ' does not repaint during this pause.
                        Threading.Thread.Sleep(3000)

                        'Now begin extracting the downloaded POS file
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Extracting POS file..."))
                            Application.DoEvents()

                            ' The Using block disposes the archive even if ExtractAll throws. The
                            ' explicit Close inside it is followed by Dispose when the block ends.
                            Using zipF As New Zip(strFinalDestination)
                                ' FileExistsResolveAction.Overwrite makes a repeat extraction
                                ' replace the files from an earlier attempt instead of failing on
                                ' them.
                                Dim Options As New TransferOptions(False, True, True, "*.*", FileExistsResolveAction.Overwrite, SymlinksResolveAction.AsIs, True)
                                Dim strFNameNoExt As String = IO.Path.GetFileNameWithoutExtension(strFinalDestination)
                                ' Files are extracted into a folder named after the zip, minus its
                                ' extension, next to the zip. For example,
                                ' "...\Upgrade\Update.zip" goes to "...\Upgrade\Update".
                                Dim strTargetZipFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(strFinalDestination), strFNameNoExt)
                                zipF.ExtractAll(strTargetZipFolder, Options)
                                zipF.Close()
                            End Using
                        Catch ex As Exception
                            eRscMaster.Add("Failed to extract downloaded POS file.")
                            eRscMaster.Add(ex.Message)
                            ' If extraction fails, the two messages are recorded and the rest of
                            ' this row is skipped. IsDownloadFileComplete stays 'N', so the
                            ' download and extraction are tried again on a later run.
                            Continue For
                        End Try
                        ' Completes step 3 and sets IsReadyForPOSToUpdate, the flag that lets step
                        ' 4 pick up the POS update result.
                        Dim strSqlDetailDownloadComplete As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 3 Done', IsDownloadFileComplete = 'Y', IsReadyForPOSToUpdate = 'Y', ProcessLog = 'File extracted.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadComplete As SmartCommand = New SmartCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadComplete.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadComplete.ExecuteNonQueryCommand(eRscMaster)
                        Dim cmdSetDetailDownloadCompleteGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadCompleteGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadCompleteGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Lets step 4 run in this pass. The POS update result it reads may not
                        ' exist yet.
                        blnIsReadyForPOSToUpdate = True

                    End If
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 4)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 4 of 9..."))
                Application.DoEvents()
                ' IsReadyForUploadProductInfoAfter from dr is the starting value. Step 4 replaces
                ' it with the freshly read POS result whenever it finds the detail row.
                blnIsPOSUpdateComplete = dr("IsPOSUpdateComplete").ToString.Equals("Y")
                blnIsReadyForUploadProductInfoAfterRequired = dr("IsReadyForUploadProductInfoAfter").ToString.Equals("Y")
                'STEP 4: Check if POSUpdate is complete. If complete, manually set blnIsReadyForUploadProductInfoAfterRequired = "Y"
                If blnIsReadyForPOSToUpdate = True And blnIsPOSUpdateComplete = False Then
                    Dim sqlProductNameAfter As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    Dim cmdProductNameAfter = New SqlClient.SqlCommand(sqlProductNameAfter, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim strProductNameAfter As String = Convert.ToString(cmdProductNameAfter.ExecuteScalar)

                    'Update ProductCoverInfo & Serial Key.
                    Dim blnIsProductCoverProPackInvalid As Boolean = False
                    ' As in step 2, the flag is forced True, so an empty serial key and the fixed
                    ' cover expiry date are written again.
                    blnIsProductCoverProPackInvalid = True
                    Dim dtProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim strProductSerialKey As String = "EVALUATION"
                    Dim strProductCoverSerialKey As String = String.Empty
                    If blnIsProductCoverProPackInvalid = True Then
                        strProductSerialKey = String.Empty
                    End If

                    ' Rewrites only the cover expiry and the two serial keys, on both stores.
                    Dim strSqlUpdateD As String = "UPDATE AcClientSocketPOSUpdateD SET ProductCoverExpiryDate = @ProductCoverExpiryDate#d, ProductSerialKey = @ProductSerialKey#s, ProductCoverSerialKey = @ProductCoverSerialKey#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdD As SmartCommand = New SmartCommand(strSqlUpdateD)
                    cmdD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdD.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGESD As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateD)
                    cmdGESD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGESD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdGESD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdGESD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdGESD.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Reads the POS update's own outcome for this detail from the SmartSQLClient
                    ' store. The column names come back in this row, not in dr.
                    Dim sql As String = "SELECT IsReadyForPOSToUpdate, POSUpdateStartTime, POSUpdateEndTime, POSUpdateProcessLog, IsPOSUpdateComplete FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    Dim cmdD2 As New SqlClient.SqlCommand(sql)
                    cmdD2.CommandType = CommandType.Text
                    cmdD2.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdD2.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    Dim daD2 As New SqlClient.SqlDataAdapter(cmdD2)
                    Dim dsD2 = New DataSet
                    daD2.Fill(dsD2, "AcClientSocketPOSUpdateD")
                    Dim drD2 As DataRow = Nothing
                    ' If the detail row is missing on that store, nothing is changed. The locally
                    ' held flag for step 5 stays at its value from dr.
                    If dsD2.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        drD2 = dsD2.Tables("AcClientSocketPOSUpdateD").Rows(0)

                        Dim strSqlUpdateD2 As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 4', POSUpdateStartTime = @POSUpdateStartTime#t, POSUpdateEndTime = @POSUpdateEndTime#t, IsPOSUpdateComplete = @IsPOSUpdateComplete#s, POSUpdateProcessLog = @POSUpdateProcessLog#s, IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdD3 As SmartCommand = New SmartCommand(strSqlUpdateD2)
                        cmdD3.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        ' The start and end times are copied as the raw column objects, so a
                        ' DBNull stays DBNull rather than becoming a default date.
                        cmdD3.SetParameter("POSUpdateStartTime", drD2("POSUpdateStartTime"))
                        cmdD3.SetParameter("POSUpdateEndTime", drD2("POSUpdateEndTime"))
                        cmdD3.SetParameter("IsPOSUpdateComplete", drD2("IsPOSUpdateComplete").ToString)
                        cmdD3.SetParameter("POSUpdateProcessLog", drD2("POSUpdateProcessLog").ToString)
                        ' drD2(...) is an Object. Equals("Y") is True only for the string "Y", so
                        ' DBNull or "N" sends "N" to both stores and blocks step 5 in this pass.
                        If drD2("IsPOSUpdateComplete").Equals("Y") Then
                            cmdD3.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                            blnIsReadyForUploadProductInfoAfterRequired = True
                        Else
                            cmdD3.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                            blnIsReadyForUploadProductInfoAfterRequired = False
                        End If
                        cmdD3.ExecuteNonQueryCommand(eRscMaster)

                        'GES
                        Dim strSqlUpdateGESD2 As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 4', IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdGESD3 As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateGESD2)
                        cmdGESD3.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        If drD2("IsPOSUpdateComplete").Equals("Y") Then
                            cmdGESD3.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                        Else
                            cmdGESD3.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                        End If
                        cmdGESD3.ExecuteNonQueryCommandAsync(eRscMaster)

                    End If

                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 5)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 5 of 9..."))
                Application.DoEvents()
                ' These two values decide whether step 5 still needs doing and whether step 6 may
                ' start without step 5 running in this pass.
                blnIsUploadProductInfoAfterComplete = dr("IsUploadProductInfoAfterComplete").ToString.Equals("Y")
                blnIsReadyForDownloadClientSocketFileRequired = dr("IsReadyForDownloadClientSocketFile").ToString.Equals("Y")
                'STEP 5:
                If blnIsReadyForUploadProductInfoAfterRequired = True And blnIsUploadProductInfoAfterComplete = False Then
                    ' Reads Sysparam again, now as the "after" snapshot. The same first-row rule
                    ' and the same defaults (1 Jan 1899, empty version) as step 2 apply.
                    Dim strSQL As String = "SELECT * FROM Sysparam"
                    Dim da As New SqlClient.SqlDataAdapter(strSQL, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As New DataSet
                    da.Fill(ds, "Sysparam")
                    Dim dataRow As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        dataRow = ds.Tables("Sysparam").Rows(0)
                    End If
                    Dim strProductVersionAfter As String = String.Empty
                    Dim dtProductUpgradeDateAfter As Date = New Date(1899, 1, 1)
                    If dataRow IsNot Nothing Then
                        strProductVersionAfter = dataRow("ParamValue").ToString
                        dtProductUpgradeDateAfter = Convert.ToDateTime(dataRow("UpgradeDate"))
                    End If
                    ' Saves the post-update version and date, completes step 5, and sets
                    ' IsReadyForDownloadClientSocketFile for step 6.
                    Dim strSqlUploadAfterProductInfo As String = "UPDATE AcClientSocketPOSUpdateD SET IsUploadProductInfoAfterComplete = 'Y', IsReadyForDownloadClientSocketFile = 'Y', ProcessStage = 'STEP 5 Done', ProductVersionAfter = @ProductVersionAfter#s, ProductUpgradeDateAfter = @ProductUpgradeDateAfter#t WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdUploadAfterProductInfo As SmartCommand = New SmartCommand(strSqlUploadAfterProductInfo)
                    cmdUploadAfterProductInfo.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdUploadAfterProductInfo.SetParameter("ProductVersionAfter", strProductVersionAfter)
                    cmdUploadAfterProductInfo.SetParameter("ProductUpgradeDateAfter", dtProductUpgradeDateAfter)

                    cmdUploadAfterProductInfo.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGESUploadAfterProductInfo As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUploadAfterProductInfo)
                    cmdGESUploadAfterProductInfo.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGESUploadAfterProductInfo.SetParameter("ProductVersionAfter", strProductVersionAfter)
                    cmdGESUploadAfterProductInfo.SetParameter("ProductUpgradeDateAfter", dtProductUpgradeDateAfter)

                    cmdGESUploadAfterProductInfo.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Both locals are raised so steps 6 and 7 can follow immediately.
                    blnIsUploadProductInfoAfterComplete = True
                    blnIsReadyForDownloadClientSocketFileRequired = True
                End If


                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 6)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 6 of 9..."))
                Application.DoEvents()
                ' All remaining flags are loaded from dr here. Steps 6 to 9 can raise them further
                ' during this pass.
                blnIsClientSocketRequiredToUpdate = dr("IsClientSocketRequiredToUpdate").ToString.Equals("Y")
                blnIsDownloadClientSocketFileComplete = dr("IsDownloadClientSocketFileComplete").ToString.Equals("Y")
                blnIsReadyForClientSocketToUpdate = dr("IsReadyForClientSocketToUpdate").ToString.Equals("Y")
                blnIsClientSocketUpdateComplete = dr("IsClientSocketUpdateComplete").ToString.Equals("Y")
                blnIsUpdateProcessComplete = dr("IsUpdateProcessComplete").ToString.Equals("Y")
                'STEP 6: Check whether ClientSocket is required to update
                If blnIsReadyForDownloadClientSocketFileRequired = True And blnIsClientSocketRequiredToUpdate = False And blnIsDownloadClientSocketFileComplete = False Then
                    blnIsClientSocketRequiredToUpdate = True
                    Dim strSql As String = "UPDATE AcClientSocketPOSUpdateD SET IsClientSocketRequiredToUpdate = 'Y', ProcessStage = 'STEP 6 Done' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmd As SmartCommand = New SmartCommand(strSql)
                    cmd.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmd.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSql)
                    cmdGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGES.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 7)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 7 of 9..."))
                Application.DoEvents()
                'STEP 7: Download ClientSocket File
                If blnIsClientSocketRequiredToUpdate = True And blnIsReadyForDownloadClientSocketFileRequired = True And blnIsDownloadClientSocketFileComplete = False Then
                    Dim ftpInfo As New SmartFtpConnectionInfo
                    With ftpInfo
                        .FtpServerAddress = "10.200.0.5"
                        .FtpServerPort = 21
                        .FtpServerUserName = "ftpuser"
                        .FtpServerPassword = "<FTP_PASSWORD>"
                    End With
                    ReadFtpSetting(ftpInfo)

                    FtpClient = New Atp.Net.Ftp
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0
                    FtpClient.Passive = True
                    FtpClient.Timeout = 180000
                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    FtpClient.Encoding = Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    FtpClient.Connect(ftpInfo.FtpServerAddress, ftpInfo.FtpServerPort)
                    FtpClient.Authenticate(ftpInfo.FtpServerUserName, ftpInfo.FtpServerPassword)
                    Dim strPath As String = String.Empty
                    Dim strCachePath As String = IO.Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If IO.Directory.Exists(strCachePath) = False Then
                        IO.Directory.CreateDirectory(strCachePath)
                    End If
                    Dim lngSize As Long = 0

                    Dim blnIsIgnoreClientSocketLockDown As Boolean = True
                    'x64
                    strPath = strFTPPathClientSocket_x64

                    ' Only the x64 path from the row is downloaded. The local file name and the
                    ' cache folder follow the same rule as the POS package in step 3.
                    Dim strDownloadedFilename As String = IO.Path.GetFileName(strPath)
                    Dim strFinalDestination As String = IO.Path.Combine(strCachePath, strDownloadedFilename)
                    ' The size fields are overwritten with this file's values, so the progress
                    ' labels now describe the client socket download.
                    _remoteFileSize = FtpClient.GetFileLength(strPath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))

                    Dim ifo As New IO.FileInfo(strFinalDestination)
                    If (ifo.Exists) Then
                        _localDownloadedFileSize = ifo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If

                    ' The local path is stored as DownloadClientSocketFileName. Step 8 reads it
                    ' back to find the extracted folder it hands to the transfer program.
                    Dim strSqlDetailDownloadStartTime As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 7.1', DownloadClientSocketFileStartTime = @DownloadClientSocketFileStartTime#t, DownloadClientSocketFileName = @DownloadClientSocketFileName#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdSetDetailDownloadStartTime As SmartCommand = New SmartCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadClientSocketFileStartTime", Now)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadClientSocketFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTime.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdSetDetailDownloadStartTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadClientSocketFileStartTime", Now)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadClientSocketFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Downloading Client Socket file..."))
                    Application.DoEvents()
                    ' Resumes or starts the client socket transfer. A return of -1 removes the
                    ' local file, as in step 3, so step 7 starts over on the next run.
                    lngSize = FtpClient.ResumeDownloadFile(strPath, strFinalDestination)

                    If lngSize = -1 Then
                        If IO.File.Exists(strFinalDestination) Then
                            Try
                                IO.File.Delete(strFinalDestination)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf lngSize = -1 Then
                        'Do nothing, already downloaded
                    Else
                        ' Stage 7.2 is saved before extraction, so a failed unzip leaves the row
                        ' showing this stage and IsDownloadClientSocketFileComplete still 'N'.
                        Dim strSqlDetailDownloadEndTime = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 7.2', DownloadClientSocketFileEndTime = @DownloadClientSocketFileEndTime#t, ProcessLog='Extracting file...' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadEndTime As SmartCommand = New SmartCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTime.SetParameter("DownloadClientSocketFileEndTime", Now)
                        cmdSetDetailDownloadEndTime.ExecuteNonQueryCommand(eRscMaster)

                        Dim cmdSetDetailDownloadEndTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("DownloadClientSocketFileEndTime", Now)
                        cmdSetDetailDownloadEndTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        Threading.Thread.Sleep(3000)

                        'Now begin extracting the downloaded Client Socket file
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Extracting Client Socket file..."))
                            Application.DoEvents()

                            ' The client socket zip is extracted into a folder next to it, named
                            ' after the file without its extension. Step 8 rebuilds this same
                            ' folder path from the stored file name.
                            Using zipF As New Zip(strFinalDestination)
                                Dim Options As New TransferOptions(False, True, True, "*.*", FileExistsResolveAction.Overwrite, SymlinksResolveAction.AsIs, True)
                                Dim strFNameNoExt As String = IO.Path.GetFileNameWithoutExtension(strFinalDestination)
                                Dim strTargetZipFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(strFinalDestination), strFNameNoExt)
                                zipF.ExtractAll(strTargetZipFolder, Options)
                                zipF.Close()
                            End Using
                        Catch ex As Exception
                            eRscMaster.Add("Failed to extract downloaded Client Socket file.")
                            eRscMaster.Add(ex.Message)
                            ' Skips steps 8 and 9 for this row. The download and extraction are
                            ' repeated on the next run.
                            Continue For
                        End Try

                        ' Completes step 7 and sets IsReadyForClientSocketToUpdate, the flag step
                        ' 8 waits for.
                        Dim strSqlDetailDownloadComplete As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 7 Done', IsDownloadClientSocketFileComplete = 'Y', IsReadyForClientSocketToUpdate = 'Y', ProcessLog = 'Client Socket File extracted.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadComplete As SmartCommand = New SmartCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadComplete.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadComplete.ExecuteNonQueryCommand(eRscMaster)

                        Dim cmdSetDetailDownloadCompleteGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadCompleteGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadCompleteGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Allows step 8 to start in this same pass.
                        blnIsReadyForClientSocketToUpdate = True

                    End If
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 8)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 8 of 9..."))
                Application.DoEvents()
                'STEP 8: Auto Update ClientSocket, replace SmartIMSClientSocket.exe and restart SmartIMSClientSocket.exe
                If blnIsReadyForClientSocketToUpdate = True And blnIsClientSocketUpdateComplete = False Then
                    ' Reads the current client socket state for this detail from the
                    ' SmartSQLClient store. The DownloadClientSocketFileName found there gives the
                    ' folder to install from. If the row is missing, step 8 does nothing.
                    Dim sql As String = "SELECT ClientSocketUpdateStartTime, ClientSocketUpdateStartTime, IsClientSocketUpdateComplete, ClientSocketVersionAfter, IsUpdateProcessComplete, DownloadClientSocketFileName FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    Dim cmd2 As New SqlClient.SqlCommand(sql)
                    cmd2.CommandType = CommandType.Text
                    cmd2.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmd2.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    Dim da2 As New SqlClient.SqlDataAdapter(cmd2)
                    Dim ds2 = New DataSet
                    da2.Fill(ds2, "AcClientSocketPOSUpdateD")
                    Dim dr2 As DataRow = Nothing
                    If ds2.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        dr2 = ds2.Tables("AcClientSocketPOSUpdateD").Rows(0)
                        ' If that store already reports the client socket update as complete, step
                        ' 8 does nothing here. Step 9 then depends on the flags loaded from dr.
                        Dim blnIsS0064ClientSocketUpdateComplete As Boolean = dr2("IsClientSocketUpdateComplete").ToString.Equals("Y")
                        If blnIsS0064ClientSocketUpdateComplete = False Then
                            Dim strTargetX64FileName As String = String.Empty
                            Dim blnIsReadyToUpdate As Boolean = True

                            ' The target's date and time are cut out of the x64 FTP path.
                            ' Splitting "/" from a path that begins with "/" makes element 0
                            ' empty. For example, "/a/b/Name-20240315/1030/file.zip" gives element
                            ' 3 "Name-20240315" and element 4 "1030". The path must have at least
                            ' five "/"-separated parts and a "-" in part 3, otherwise the index
                            ' throws and the outer Catch ends the run.
                            strTargetX64FileName = strFTPPathClientSocket_x64
                            Dim strArray1() As String = strTargetX64FileName.Split("/")
                            Dim strArray2() As String = strArray1(3).Split("-")
                            Dim strTargetX64_UpdateDate As String = strArray2(1)
                            Dim strTargetX64_UpdateTime As String = strArray1(4)
                            ' For the example path this produces "20240315 1030".
                            Dim dtTargetFileX64_UpdateDateDateTime As String = String.Format("{0} {1}", strTargetX64_UpdateDate, strTargetX64_UpdateTime)
                            ' The current client socket value is the fixed text "2024.3 Build
                            ' 0008", held in a variable whose name says date-time.
                            Dim dtCurrentFileX64_UpdateDateDateTime As String = "2024.3 Build 0008"

                            ' A string comparison. With the example target "20240315 1030", the
                            ' first four characters match, then '.' (code 46) sorts before '0'
                            ' (code 48), so the current value counts as older and the update
                            ' branch is taken.
                            If dtCurrentFileX64_UpdateDateDateTime < dtTargetFileX64_UpdateDateDateTime Then

                                ' Stage 8.1 records the start time with
                                ' IsClientSocketUpdateComplete = 'N'. If the hand-over fails, the
                                ' next run finds step 8 still open.
                                Dim strSqlUpdateS0064ClientSocketStartTime As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 8.1', ClientSocketUpdateStartTime = @ClientSocketUpdateStartTime#t, IsClientSocketUpdateComplete = @IsClientSocketUpdateComplete#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                                Dim cmdSetStartUpdateS0064Time As SmartCommand = New SmartCommand(strSqlUpdateS0064ClientSocketStartTime)
                                cmdSetStartUpdateS0064Time.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdSetStartUpdateS0064Time.SetParameter("ClientSocketUpdateStartTime", Now)
                                cmdSetStartUpdateS0064Time.SetParameter("IsClientSocketUpdateComplete", "N")
                                cmdSetStartUpdateS0064Time.ExecuteNonQueryCommand(eRscMaster)

                                ' This mirrored write uses ExecuteNonQueryCommand rather than the
                                ' Async form used elsewhere, so it has finished before
                                ' Process.Start and Application.Exit run.
                                Dim cmdSetStartUpdateS0064TimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateS0064ClientSocketStartTime)
                                cmdSetStartUpdateS0064TimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdSetStartUpdateS0064TimeGES.SetParameter("ClientSocketUpdateStartTime", Now)
                                cmdSetStartUpdateS0064TimeGES.SetParameter("IsClientSocketUpdateComplete", "N")
                                cmdSetStartUpdateS0064TimeGES.ExecuteNonQueryCommand(eRscMaster)

                                ' The transfer program is expected in a SmartUpdateTransfer folder
                                ' under this program's startup folder.
                                Dim strSmartUpdateTransferExeFileName As String = IO.Path.Combine(Application.StartupPath, "SmartUpdateTransfer\SmartUpdateTransfer.exe")
                                ' Rebuilds the extraction folder from the stored zip path. For
                                ' example, "...\Upgrade\Socket.zip" becomes "...\Upgrade\Socket",
                                ' the same folder step 7 extracted into.
                                Dim strSourceDirectory As String = IO.Path.Combine(IO.Path.GetDirectoryName(dr2("DownloadClientSocketFileName").ToString), IO.Path.GetFileNameWithoutExtension(dr2("DownloadClientSocketFileName").ToString))

                                Dim strTargetDirectory As String = "SmartIMSClientSocket.exe"

                                ' Each argument is wrapped in double quotes, so paths containing
                                ' spaces arrive as single arguments: the source folder first, then
                                ' the executable name.
                                Dim arguments As String = String.Format("""{0}"" ""{1}""", strSourceDirectory, strTargetDirectory)

                                Try
                                    ' Starts the transfer program and then asks the application to
                                    ' close. Application.Exit returns to this method, so the loop
                                    ' continues: step 9 sees blnIsClientSocketUpdateComplete still
                                    ' False and writes nothing. If Process.Start throws, only the
                                    ' message is recorded and the application keeps running.
                                    System.Diagnostics.Process.Start(strSmartUpdateTransferExeFileName, arguments)
                                    Application.Exit()
                                Catch ex As Exception
                                    eRscMaster.Add(ex.Message)
                                End Try
                            Else
                                ' When the current value does not sort below the target, no
                                ' transfer happens. The request is closed at once with the fixed
                                ' version text, and both completion flags are set to 'Y'.
                                Dim strSqlUpdateS0064ClientSocket As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'Done', ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, ClientSocketVersionAfter = @ClientSocketVersionAfter#s, IsClientSocketUpdateComplete = 'Y', IsUpdateProcessComplete = 'Y' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                                Dim cmdS0064ClientSocket As SmartCommand = New SmartCommand(strSqlUpdateS0064ClientSocket)
                                cmdS0064ClientSocket.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdS0064ClientSocket.SetParameter("ClientSocketUpdateEndTime", Now)
                                cmdS0064ClientSocket.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                                cmdS0064ClientSocket.ExecuteNonQueryCommand(eRscMaster)

                                Dim cmdS0064ClientSocketGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateS0064ClientSocket)
                                cmdS0064ClientSocketGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdS0064ClientSocketGES.SetParameter("ClientSocketUpdateEndTime", Now)
                                cmdS0064ClientSocketGES.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                                cmdS0064ClientSocketGES.ExecuteNonQueryCommandAsync(eRscMaster)
                                ' With both locals True, step 9's condition fails, so the request
                                ' is not marked done a second time.
                                blnIsClientSocketUpdateComplete = True
                                blnIsUpdateProcessComplete = True
                            End If
                        End If
                    End If
                End If

                ' Step 9 runs when a row arrives with IsClientSocketUpdateComplete already 'Y' but
                ' IsUpdateProcessComplete still 'N'. It closes the request with an end time and
                ' the fixed version text on both stores.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 9)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 9 of 9..."))
                Application.DoEvents()
                'STEP 9: After ClientSocket updated, restarted new SmartIMSClientSocket, set mark it complete in POS & GES.
                If blnIsClientSocketUpdateComplete = True And blnIsUpdateProcessComplete = False Then
                    ' Unlike the Else branch of step 8, this leaves IsClientSocketUpdateComplete
                    ' unchanged, because it is already 'Y' when this branch is reached.
                    Dim strSQLMarkAllAsDone As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'Done', ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, ClientSocketVersionAfter = @ClientSocketVersionAfter#s, IsUpdateProcessComplete = 'Y' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdMarkAllAsDone As SmartCommand = New SmartCommand(strSQLMarkAllAsDone)
                    cmdMarkAllAsDone.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdMarkAllAsDone.SetParameter("ClientSocketUpdateEndTime", Now)
                    cmdMarkAllAsDone.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                    cmdMarkAllAsDone.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdMarkAllAsDoneGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSQLMarkAllAsDone)
                    cmdMarkAllAsDoneGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdMarkAllAsDoneGES.SetParameter("ClientSocketUpdateEndTime", Now)
                    cmdMarkAllAsDoneGES.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                    cmdMarkAllAsDoneGES.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
                ' "Done." is shown after each row, including rows where every step was already
                ' complete and nothing was written.
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Done."))
                Application.DoEvents()
            Next
        Catch ex As Exception
            ' Only the message is kept. Processing does not resume with the next row after an
            ' exception.
            eRscMaster.Add(ex.Message)
        End Try

        ' The End entry has the same label as the Start entry. When errors were collected, their
        ' combined text is appended after a line break.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID))
        End If
    End Sub

    ''' <summary>
    ''' The second of the two step runners that SynchronizeData chooses between, selected when
    ''' POSVersion sorts after "2021.3 Build 0140". It runs the same nine gated steps, writes the
    ''' same flags to both stores, follows the same one-new-request-per-run rule, and has the same
    ''' resume behaviour as SyncPOSUpdate_V1.
    ''' </summary>
    Private Sub SyncPOSUpdate_V2(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim dr As DataRow
        Dim i As Integer
        Dim strAcClientSocketPOSUpdateDID As String
        Dim strAcClientSocketPOSUpdateMID As String
        Dim strFTPPathPOSUpdate_TouchPOS As String, strFTPPathPOSUpdate_TouchFnB As String
        Dim strFTPPathClientSocket_x86 As String, strFTPPathClientSocket_x64 As String
        Dim blnIsUpdateProcessInitiated As Boolean, blnIsUploadProductInfoBeforeRequired As Boolean, blnIsUploadProductInfoBeforeComplete As Boolean
        Dim blnIsDownloadFileRequired As Boolean, blnIsDownloadFileComplete As Boolean, blnIsReadyForPOSToUpdate As Boolean, blnIsPOSUpdateComplete As Boolean
        Dim blnIsReadyForUploadProductInfoAfterRequired As Boolean, blnIsUploadProductInfoAfterComplete As Boolean, blnIsReadyForDownloadClientSocketFileRequired As Boolean
        Dim blnIsClientSocketRequiredToUpdate As Boolean
        Dim blnIsDownloadClientSocketFileComplete As Boolean, blnIsReadyForClientSocketToUpdate As Boolean, blnIsClientSocketUpdateComplete As Boolean
        Dim blnIsUpdateProcessComplete As Boolean
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID))
        '------------------------------------------------------------------------------------------
        'This function will move whatever the raw data from AcClientSocketPOSUpdateM & AcClientSocketPOSUpdateD from GES to POS.
        'Beside that, AcClientSocket related tables will be created if they don't already exist in POS.
        '------------------------------------------------------------------------------------------
        SmartUpdaterInfo.CreateClientSocketPOSUpdateToPOSDB()

        ' As in V1, the procedure's row order decides which new request is started and which are
        ' marked Skipped.
        Dim cmdServerData As New SmartCommand("Exec pfSyncAcClientSocketPOSUpdateMSelect @AcClientSocketID#s")
        cmdServerData.SetParameter("AcClientSocketID", AcClientSocketID)
        dtServerData = cmdServerData.ExecuteDataTable(eRscMaster)

        i = 0
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()
        Try
            ' One row is one request detail. Any uncaught exception inside the loop ends the run
            ' for every row that follows.
            For Each dr In dtServerData.Rows
                'STEP 1 STARTER First!!!
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 1 of 9..."))
                Application.DoEvents()
                i = i + 1
                strAcClientSocketPOSUpdateDID = dr("AcClientSocketPOSUpdateDID").ToString
                strAcClientSocketPOSUpdateMID = String.Empty
                strFTPPathPOSUpdate_TouchPOS = dr("FTPPathTouchPOS").ToString
                strFTPPathPOSUpdate_TouchFnB = dr("FTPPathTouchFNB").ToString
                strFTPPathClientSocket_x86 = dr("FTPPathClientSocket").ToString
                strFTPPathClientSocket_x64 = dr("FTPPathClientSocketX64").ToString

                blnIsUpdateProcessInitiated = dr("IsUpdateProcessInitiated").ToString.Equals("Y")
                blnIsUploadProductInfoBeforeRequired = dr("IsReadyForUploadProductInfoBefore").ToString.Equals("Y")
                'Step 0: First copy header and detail data from GES to POS --- begin
                If blnIsUpdateProcessInitiated = False Then
                    Dim cmd As SmartCommand = New SmartCommand("SELECT a.* FROM AcClientSocketPOSUpdateM a WHERE EXISTS (SELECT 1 FROM AcClientSocketPOSUpdateD x WHERE x.AcClientSocketPOSUpdateMID = a.AcClientSocketPOSUpdateMID AND x.AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s)")
                    cmd.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    Dim dt1 = cmd.ExecuteDataTable(eRscMaster)
                    Dim dr1 As DataRow = Nothing
                    If dt1.Rows.Count > 0 Then
                        dr1 = dt1.Rows(0)
                        strAcClientSocketPOSUpdateMID = dr1("AcClientSocketPOSUpdateMID").ToString
                    End If

                    ' Every new request after the first row visited in this run is closed as
                    ' Skipped on both stores and goes no further.
                    If i > 1 Then
                        Dim strSQL As String = "UPDATE AcClientSocketPOSUpdateD SET IsUpdateProcessComplete = 'Y', ProcessStage = 'Skipped', ProcessLog='Skipped due to old request.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSkip As SmartCommand = New SmartCommand(strSQL)
                        cmdSkip.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSkip.ExecuteNonQueryCommand(eRscMaster)

                        Dim cmdSkipGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSQL)
                        cmdSkipGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSkipGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        Continue For
                    End If

                    Dim cmdD As SmartCommand = New SmartCommand("SELECT * FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                    cmdD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    Dim dtD = cmdD.ExecuteDataTable(eRscMaster)
                    Dim drD As DataRow = Nothing
                    If dtD.Rows.Count > 0 Then
                        drD = dtD.Rows(0)
                    End If

                    'Delete old same request
                    Dim strSqlDeleteOldSame As StringBuilder = New StringBuilder()
                    strSqlDeleteOldSame.AppendLine("DELETE AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                    strSqlDeleteOldSame.AppendLine("DELETE AcClientSocketPOSUpdateM WHERE AcClientSocketPOSUpdateMID = @AcClientSocketPOSUpdateMID#s")
                    Dim cmdDeleteOldGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDeleteOldSame.ToString)
                    cmdDeleteOldGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdDeleteOldGES.SetParameter("AcClientSocketPOSUpdateMID", strAcClientSocketPOSUpdateMID)
                    cmdDeleteOldGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    'Copy data from GES to POS
                    Dim strSQLM As String = "SELECT * FROM AcClientSocketPOSUpdateM WHERE 1 = 2"
                    ' The empty result from "WHERE 1 = 2" supplies only the schema. The command
                    ' builder needs it to build the INSERT that copies the master row into the
                    ' SmartSQLClient store.
                    Dim daM As New SqlClient.SqlDataAdapter(strSQLM, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim dsMasterM As New DataSet
                    daM.Fill(dsMasterM, "AcClientSocketPOSUpdateM")
                    Dim cbM As New SqlClient.SqlCommandBuilder(daM)
                    daM.InsertCommand = cbM.GetInsertCommand()
                    daM.UpdateCommand = cbM.GetUpdateCommand()
                    Dim drMasterM As DataRow = dsMasterM.Tables("AcClientSocketPOSUpdateM").NewRow()
                    SmartLib.DBCopyDataRowToDataRowWithColumnExists(dr1, drMasterM)
                    dsMasterM.Tables("AcClientSocketPOSUpdateM").Rows.Add(drMasterM)
                    daM.Update(dsMasterM, "AcClientSocketPOSUpdateM")

                    Dim strSQLD As String = "SELECT * FROM AcClientSocketPOSUpdateD WHERE 1 = 2"
                    Dim daD As New SqlClient.SqlDataAdapter(strSQLD, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim dsMasterD As New DataSet
                    daD.Fill(dsMasterD, "AcClientSocketPOSUpdateD")
                    Dim cbD As New SqlClient.SqlCommandBuilder(daD)
                    daD.InsertCommand = cbD.GetInsertCommand()
                    daD.UpdateCommand = cbD.GetUpdateCommand()
                    Dim drMasterD As DataRow = dsMasterD.Tables("AcClientSocketPOSUpdateD").NewRow()
                    SmartLib.DBCopyDataRowToDataRowWithColumnExists(drD, drMasterD)
                    dsMasterD.Tables("AcClientSocketPOSUpdateD").Rows.Add(drMasterD)
                    daD.Update(dsMasterD, "AcClientSocketPOSUpdateD")

                    Dim strSqlStep1Complete As String = "UPDATE AcClientSocketPOSUpdateD SET IsUpdateProcessInitiated = 'Y', IsReadyForUploadProductInfoBefore ='Y', ProcessStage = 'STEP 1 Done' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdStep1Complete As SmartCommand = New SmartCommand(strSqlStep1Complete)
                    cmdStep1Complete.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdStep1Complete.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdStep1CompleteGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlStep1Complete)
                    cmdStep1CompleteGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdStep1CompleteGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    blnIsUpdateProcessInitiated = True
                    blnIsUploadProductInfoBeforeRequired = True
                End If
                'Step 0: First copy header and detail data from GES to POS --- end

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 2)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 2 of 9..."))
                Application.DoEvents()
                blnIsUploadProductInfoBeforeComplete = dr("IsUploadProductInfoBeforeComplete").ToString.Equals("Y")
                blnIsDownloadFileRequired = dr("IsReadyForDownloadFile").ToString.Equals("Y")
                'STEP 2:
                If blnIsUploadProductInfoBeforeRequired = True And blnIsUploadProductInfoBeforeComplete = False Then
                    'Upload Before Product Info to GES
                    Dim sql As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    Dim cmdProductInfo As New SqlClient.SqlCommand(sql, SmartSQLClient.Instance.SmartSQLClientConnection)

                    Dim strSQL As String = "SELECT * FROM Sysparam"
                    Dim da As New SqlClient.SqlDataAdapter(strSQL, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As New DataSet
                    da.Fill(ds, "Sysparam")
                    Dim dataRow As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        dataRow = ds.Tables("Sysparam").Rows(0)
                    End If

                    Dim strProductName As String = Convert.ToString(cmdProductInfo.ExecuteScalar())
                    Dim strProductVersionBefore As String = String.Empty
                    Dim dtProductUpgradeDateBefore As Date = New Date(1899, 1, 1)
                    Dim strClientSocketVersionBefore As String = String.Empty
                    If dataRow IsNot Nothing Then
                        strProductVersionBefore = dataRow("ParamValue").ToString
                        dtProductUpgradeDateBefore = Convert.ToDateTime(dataRow("UpgradeDate"))
                        strClientSocketVersionBefore = "2024.3 Build 0008"
                    End If
                    Dim blnIsProductCoverProPackInvalid As Boolean = False
                    blnIsProductCoverProPackInvalid = True
                    Dim dtProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim strProductSerialKey As String = "EVALUATION"
                    Dim strProductCoverSerialKey As String = String.Empty
                    If blnIsProductCoverProPackInvalid = True Then
                        strProductSerialKey = String.Empty
                    End If

                    ' Completes step 2 by recording product name, version, upgrade date and the
                    ' fixed client socket version. The serial key is always empty and the cover
                    ' expiry always 1 Jan 3000. It also opens step 3.
                    Dim strSqlUpdateD As String = "UPDATE AcClientSocketPOSUpdateD SET IsUploadProductInfoBeforeComplete = 'Y', IsReadyForDownloadFile = 'Y', ProcessStage = 'STEP 2 Done', ProductName = @ProductName#s, ProductVersionBefore = @ProductVersionBefore#s, ProductUpgradeDateBefore = @ProductUpgradeDateBefore#t, ClientSocketVersionBefore = @ClientSocketVersionBefore#s, ProductCoverExpiryDate = @ProductCoverExpiryDate#d, ProductSerialKey = @ProductSerialKey#s, ProductCoverSerialKey = @ProductCoverSerialKey#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdD As SmartCommand = New SmartCommand(strSqlUpdateD)
                    cmdD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdD.SetParameter("ProductName", strProductName)
                    cmdD.SetParameter("ProductVersionBefore", strProductVersionBefore)
                    cmdD.SetParameter("ProductUpgradeDateBefore", dtProductUpgradeDateBefore)
                    cmdD.SetParameter("ClientSocketVersionBefore", strClientSocketVersionBefore)
                    cmdD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdD.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGESD As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateD)
                    cmdGESD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGESD.SetParameter("ProductName", strProductName)
                    cmdGESD.SetParameter("ProductVersionBefore", strProductVersionBefore)
                    cmdGESD.SetParameter("ProductUpgradeDateBefore", dtProductUpgradeDateBefore)
                    cmdGESD.SetParameter("ClientSocketVersionBefore", strClientSocketVersionBefore)
                    cmdGESD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdGESD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdGESD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdGESD.ExecuteNonQueryCommandAsync(eRscMaster)

                    blnIsDownloadFileRequired = True

                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 3)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 3 of 9..."))
                Application.DoEvents()
                blnIsDownloadFileComplete = dr("IsDownloadFileComplete").ToString.Equals("Y")
                blnIsReadyForPOSToUpdate = dr("IsReadyForPOSToUpdate").ToString.Equals("Y")
                'STEP 3: Download file
                If blnIsDownloadFileRequired = True And blnIsDownloadFileComplete = False Then

                    Dim ftpInfo As New SmartFtpConnectionInfo
                    With ftpInfo
                        .FtpServerAddress = "10.200.0.5"
                        .FtpServerPort = 21
                        .FtpServerUserName = "ftpuser"
                        .FtpServerPassword = "<FTP_PASSWORD>"
                    End With
                    ReadFtpSetting(ftpInfo)

                    ' A new WithEvents client is created per download, so FtpClient_Progress
                    ' follows whichever transfer is current.
                    FtpClient = New Atp.Net.Ftp
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0
                    FtpClient.Passive = True
                    FtpClient.Timeout = 180000
                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    FtpClient.Encoding = Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    FtpClient.Connect(ftpInfo.FtpServerAddress, ftpInfo.FtpServerPort)
                    FtpClient.Authenticate(ftpInfo.FtpServerUserName, ftpInfo.FtpServerPassword)
                    Dim sqlProductName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    Dim cmdProductName = New SqlClient.SqlCommand(sqlProductName, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim strProductName As String = Convert.ToString(cmdProductName.ExecuteScalar)
                    Dim strPath As String = String.Empty
                    Dim strCachePath As String = IO.Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If IO.Directory.Exists(strCachePath) = False Then
                        IO.Directory.CreateDirectory(strCachePath)
                    End If
                    Dim lngSize As Long = 0

                    If strProductName.ToUpper.Equals("TOUCHPOS") Then strPath = strFTPPathPOSUpdate_TouchPOS
                    If strProductName.ToUpper.Equals("TOUCHFNB") Then strPath = strFTPPathPOSUpdate_TouchFnB
                    If strProductName.ToUpper.Equals("TOUCHPOS_CARING") Then strPath = strFTPPathPOSUpdate_TouchPOS

                    Dim strDownloadedFilename As String = IO.Path.GetFileName(strPath)
                    Dim strFinalDestination As String = IO.Path.Combine(strCachePath, strDownloadedFilename)
                    _remoteFileSize = FtpClient.GetFileLength(strPath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))
                    Dim ifo As New IO.FileInfo(strFinalDestination)
                    If (ifo.Exists) Then
                        _localDownloadedFileSize = ifo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If
                    Dim strSqlDetailDownloadStartTime As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 3.1', DownloadFileStartTime = @DownloadFileStartTime#t, DownloadedFileName = @DownloadedFileName#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdSetDetailDownloadStartTime As SmartCommand = New SmartCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadFileStartTime", Now)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadedFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTime.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdSetDetailDownloadStartTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadFileStartTime", Now)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadedFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Downloading POS file..."))
                    ' Resumes from any partial file in the cache. A return of -1 deletes that
                    ' file, so the next attempt starts from zero.
                    lngSize = FtpClient.ResumeDownloadFile(strPath, strFinalDestination)
                    If lngSize = -1 Then
                        If IO.File.Exists(strFinalDestination) Then
                            Try
                                IO.File.Delete(strFinalDestination)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf lngSize = -1 Then
                        'Do nothing, already downloaded
                    Else
                        Dim strSqlDetailDownloadEndTime = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 3.2', DownloadFileEndTime = @DownloadFileEndTime#t, ProcessLog='Extracting file...' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadEndTime As SmartCommand = New SmartCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTime.SetParameter("DownloadFileEndTime", Now)
                        cmdSetDetailDownloadEndTime.ExecuteNonQueryCommand(eRscMaster)
                        Dim cmdSetDetailDownloadEndTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("DownloadFileEndTime", Now)
                        cmdSetDetailDownloadEndTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        Threading.Thread.Sleep(3000)

                        'Now begin extracting the downloaded POS file
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Extracting POS file..."))
                            Application.DoEvents()

                            ' Extracts into a folder next to the zip, named after the zip without
                            ' its extension, overwriting earlier files. A failure skips the rest
                            ' of this row and leaves step 3 open.
                            Using zipF As New Zip(strFinalDestination)
                                Dim Options As New TransferOptions(False, True, True, "*.*", FileExistsResolveAction.Overwrite, SymlinksResolveAction.AsIs, True)
                                Dim strFNameNoExt As String = IO.Path.GetFileNameWithoutExtension(strFinalDestination)
                                Dim strTargetZipFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(strFinalDestination), strFNameNoExt)
                                zipF.ExtractAll(strTargetZipFolder, Options)
                                zipF.Close()
                            End Using
                        Catch ex As Exception
                            eRscMaster.Add("Failed to extract downloaded POS file.")
                            eRscMaster.Add(ex.Message)
                            Continue For
                        End Try
                        Dim strSqlDetailDownloadComplete As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 3 Done', IsDownloadFileComplete = 'Y', IsReadyForPOSToUpdate = 'Y', ProcessLog = 'File extracted.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadComplete As SmartCommand = New SmartCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadComplete.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadComplete.ExecuteNonQueryCommand(eRscMaster)
                        Dim cmdSetDetailDownloadCompleteGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadCompleteGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadCompleteGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        blnIsReadyForPOSToUpdate = True

                    End If
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 4)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 4 of 9..."))
                Application.DoEvents()
                blnIsPOSUpdateComplete = dr("IsPOSUpdateComplete").ToString.Equals("Y")
                blnIsReadyForUploadProductInfoAfterRequired = dr("IsReadyForUploadProductInfoAfter").ToString.Equals("Y")
                'STEP 4: Check if POSUpdate is complete. If complete, manually set blnIsReadyForUploadProductInfoAfterRequired = "Y"
                If blnIsReadyForPOSToUpdate = True And blnIsPOSUpdateComplete = False Then
                    Dim sqlProductNameAfter As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    Dim cmdProductNameAfter = New SqlClient.SqlCommand(sqlProductNameAfter, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim strProductNameAfter As String = Convert.ToString(cmdProductNameAfter.ExecuteScalar)

                    'Update ProductCoverInfo & Serial Key.
                    Dim blnIsProductCoverProPackInvalid As Boolean = False
                    blnIsProductCoverProPackInvalid = True
                    Dim dtProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim strProductSerialKey As String = "EVALUATION"
                    Dim strProductCoverSerialKey As String = String.Empty
                    If blnIsProductCoverProPackInvalid = True Then
                        strProductSerialKey = String.Empty
                    End If

                    Dim strSqlUpdateD As String = "UPDATE AcClientSocketPOSUpdateD SET ProductCoverExpiryDate = @ProductCoverExpiryDate#d, ProductSerialKey = @ProductSerialKey#s, ProductCoverSerialKey = @ProductCoverSerialKey#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdD As SmartCommand = New SmartCommand(strSqlUpdateD)
                    cmdD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdD.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGESD As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateD)
                    cmdGESD.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGESD.SetParameter("ProductCoverExpiryDate", dtProductCoverExpiryDate)
                    cmdGESD.SetParameter("ProductSerialKey", strProductSerialKey)
                    cmdGESD.SetParameter("ProductCoverSerialKey", strProductCoverSerialKey)

                    cmdGESD.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Fetches the POS update result for this detail from the SmartSQLClient store.
                    ' That result decides whether step 5 may run.
                    Dim sql As String = "SELECT IsReadyForPOSToUpdate, POSUpdateStartTime, POSUpdateEndTime, POSUpdateProcessLog, IsPOSUpdateComplete FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    Dim cmdD2 As New SqlClient.SqlCommand(sql)
                    cmdD2.CommandType = CommandType.Text
                    cmdD2.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdD2.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    Dim daD2 As New SqlClient.SqlDataAdapter(cmdD2)
                    Dim dsD2 = New DataSet
                    daD2.Fill(dsD2, "AcClientSocketPOSUpdateD")
                    Dim drD2 As DataRow = Nothing
                    If dsD2.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        drD2 = dsD2.Tables("AcClientSocketPOSUpdateD").Rows(0)

                        Dim strSqlUpdateD2 As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 4', POSUpdateStartTime = @POSUpdateStartTime#t, POSUpdateEndTime = @POSUpdateEndTime#t, IsPOSUpdateComplete = @IsPOSUpdateComplete#s, POSUpdateProcessLog = @POSUpdateProcessLog#s, IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdD3 As SmartCommand = New SmartCommand(strSqlUpdateD2)
                        cmdD3.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdD3.SetParameter("POSUpdateStartTime", drD2("POSUpdateStartTime"))
                        cmdD3.SetParameter("POSUpdateEndTime", drD2("POSUpdateEndTime"))
                        cmdD3.SetParameter("IsPOSUpdateComplete", drD2("IsPOSUpdateComplete").ToString)
                        cmdD3.SetParameter("POSUpdateProcessLog", drD2("POSUpdateProcessLog").ToString)
                        ' Only the exact string "Y" opens step 5. DBNull or any other value writes
                        ' "N" to both stores.
                        If drD2("IsPOSUpdateComplete").Equals("Y") Then
                            cmdD3.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                            blnIsReadyForUploadProductInfoAfterRequired = True
                        Else
                            cmdD3.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                            blnIsReadyForUploadProductInfoAfterRequired = False
                        End If
                        cmdD3.ExecuteNonQueryCommand(eRscMaster)

                        'GES
                        Dim strSqlUpdateGESD2 As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 4', IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdGESD3 As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateGESD2)
                        cmdGESD3.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        If drD2("IsPOSUpdateComplete").Equals("Y") Then
                            cmdGESD3.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                        Else
                            cmdGESD3.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                        End If
                        cmdGESD3.ExecuteNonQueryCommandAsync(eRscMaster)

                    End If

                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 5)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 5 of 9..."))
                Application.DoEvents()
                blnIsUploadProductInfoAfterComplete = dr("IsUploadProductInfoAfterComplete").ToString.Equals("Y")
                blnIsReadyForDownloadClientSocketFileRequired = dr("IsReadyForDownloadClientSocketFile").ToString.Equals("Y")
                'STEP 5:
                If blnIsReadyForUploadProductInfoAfterRequired = True And blnIsUploadProductInfoAfterComplete = False Then
                    Dim strSQL As String = "SELECT * FROM Sysparam"
                    Dim da As New SqlClient.SqlDataAdapter(strSQL, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As New DataSet
                    da.Fill(ds, "Sysparam")
                    Dim dataRow As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        dataRow = ds.Tables("Sysparam").Rows(0)
                    End If
                    Dim strProductVersionAfter As String = String.Empty
                    Dim dtProductUpgradeDateAfter As Date = New Date(1899, 1, 1)
                    If dataRow IsNot Nothing Then
                        strProductVersionAfter = dataRow("ParamValue").ToString
                        dtProductUpgradeDateAfter = Convert.ToDateTime(dataRow("UpgradeDate"))
                    End If
                    ' Records the version and date after the update from the first Sysparam row,
                    ' and opens step 6.
                    Dim strSqlUploadAfterProductInfo As String = "UPDATE AcClientSocketPOSUpdateD SET IsUploadProductInfoAfterComplete = 'Y', IsReadyForDownloadClientSocketFile = 'Y', ProcessStage = 'STEP 5 Done', ProductVersionAfter = @ProductVersionAfter#s, ProductUpgradeDateAfter = @ProductUpgradeDateAfter#t WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdUploadAfterProductInfo As SmartCommand = New SmartCommand(strSqlUploadAfterProductInfo)
                    cmdUploadAfterProductInfo.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdUploadAfterProductInfo.SetParameter("ProductVersionAfter", strProductVersionAfter)
                    cmdUploadAfterProductInfo.SetParameter("ProductUpgradeDateAfter", dtProductUpgradeDateAfter)

                    cmdUploadAfterProductInfo.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGESUploadAfterProductInfo As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUploadAfterProductInfo)
                    cmdGESUploadAfterProductInfo.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGESUploadAfterProductInfo.SetParameter("ProductVersionAfter", strProductVersionAfter)
                    cmdGESUploadAfterProductInfo.SetParameter("ProductUpgradeDateAfter", dtProductUpgradeDateAfter)

                    cmdGESUploadAfterProductInfo.ExecuteNonQueryCommandAsync(eRscMaster)

                    blnIsUploadProductInfoAfterComplete = True
                    blnIsReadyForDownloadClientSocketFileRequired = True
                End If


                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 6)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 6 of 9..."))
                Application.DoEvents()
                blnIsClientSocketRequiredToUpdate = dr("IsClientSocketRequiredToUpdate").ToString.Equals("Y")
                blnIsDownloadClientSocketFileComplete = dr("IsDownloadClientSocketFileComplete").ToString.Equals("Y")
                blnIsReadyForClientSocketToUpdate = dr("IsReadyForClientSocketToUpdate").ToString.Equals("Y")
                blnIsClientSocketUpdateComplete = dr("IsClientSocketUpdateComplete").ToString.Equals("Y")
                blnIsUpdateProcessComplete = dr("IsUpdateProcessComplete").ToString.Equals("Y")
                'STEP 6: Check whether ClientSocket is required to update
                If blnIsReadyForDownloadClientSocketFileRequired = True And blnIsClientSocketRequiredToUpdate = False And blnIsDownloadClientSocketFileComplete = False Then
                    ' Set before the database writes, so step 7 can follow in this pass even if
                    ' those writes report errors.
                    blnIsClientSocketRequiredToUpdate = True
                    Dim strSql As String = "UPDATE AcClientSocketPOSUpdateD SET IsClientSocketRequiredToUpdate = 'Y', ProcessStage = 'STEP 6 Done' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmd As SmartCommand = New SmartCommand(strSql)
                    cmd.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmd.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSql)
                    cmdGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdGES.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 7)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 7 of 9..."))
                Application.DoEvents()
                'STEP 7: Download ClientSocket File
                If blnIsClientSocketRequiredToUpdate = True And blnIsReadyForDownloadClientSocketFileRequired = True And blnIsDownloadClientSocketFileComplete = False Then
                    Dim ftpInfo As New SmartFtpConnectionInfo
                    With ftpInfo
                        .FtpServerAddress = "10.200.0.5"
                        .FtpServerPort = 21
                        .FtpServerUserName = "ftpuser"
                        .FtpServerPassword = "<FTP_PASSWORD>"
                    End With
                    ReadFtpSetting(ftpInfo)

                    FtpClient = New Atp.Net.Ftp
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0
                    FtpClient.Passive = True
                    FtpClient.Timeout = 180000
                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    FtpClient.Encoding = Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    FtpClient.Connect(ftpInfo.FtpServerAddress, ftpInfo.FtpServerPort)
                    FtpClient.Authenticate(ftpInfo.FtpServerUserName, ftpInfo.FtpServerPassword)
                    Dim strPath As String = String.Empty
                    Dim strCachePath As String = IO.Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If IO.Directory.Exists(strCachePath) = False Then
                        IO.Directory.CreateDirectory(strCachePath)
                    End If
                    Dim lngSize As Long = 0

                    Dim blnIsIgnoreClientSocketLockDown As Boolean = True
                    'x64
                    strPath = strFTPPathClientSocket_x64

                    Dim strDownloadedFilename As String = IO.Path.GetFileName(strPath)
                    Dim strFinalDestination As String = IO.Path.Combine(strCachePath, strDownloadedFilename)
                    _remoteFileSize = FtpClient.GetFileLength(strPath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))

                    Dim ifo As New IO.FileInfo(strFinalDestination)
                    If (ifo.Exists) Then
                        _localDownloadedFileSize = ifo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If

                    Dim strSqlDetailDownloadStartTime As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 7.1', DownloadClientSocketFileStartTime = @DownloadClientSocketFileStartTime#t, DownloadClientSocketFileName = @DownloadClientSocketFileName#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdSetDetailDownloadStartTime As SmartCommand = New SmartCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadClientSocketFileStartTime", Now)
                    cmdSetDetailDownloadStartTime.SetParameter("DownloadClientSocketFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTime.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdSetDetailDownloadStartTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadStartTime)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadClientSocketFileStartTime", Now)
                    cmdSetDetailDownloadStartTimeGES.SetParameter("DownloadClientSocketFileName", strFinalDestination)
                    cmdSetDetailDownloadStartTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Downloading Client Socket file..."))
                    Application.DoEvents()
                    ' Downloads only the x64 client socket package into the same cache folder used
                    ' for the POS file.
                    lngSize = FtpClient.ResumeDownloadFile(strPath, strFinalDestination)

                    If lngSize = -1 Then
                        If IO.File.Exists(strFinalDestination) Then
                            Try
                                IO.File.Delete(strFinalDestination)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf lngSize = -1 Then
                        'Do nothing, already downloaded
                    Else
                        Dim strSqlDetailDownloadEndTime = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 7.2', DownloadClientSocketFileEndTime = @DownloadClientSocketFileEndTime#t, ProcessLog='Extracting file...' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadEndTime As SmartCommand = New SmartCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTime.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTime.SetParameter("DownloadClientSocketFileEndTime", Now)
                        cmdSetDetailDownloadEndTime.ExecuteNonQueryCommand(eRscMaster)

                        Dim cmdSetDetailDownloadEndTimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadEndTime)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadEndTimeGES.SetParameter("DownloadClientSocketFileEndTime", Now)
                        cmdSetDetailDownloadEndTimeGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        Threading.Thread.Sleep(3000)

                        'Now begin extracting the downloaded Client Socket file
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Extracting Client Socket file..."))
                            Application.DoEvents()

                            Using zipF As New Zip(strFinalDestination)
                                Dim Options As New TransferOptions(False, True, True, "*.*", FileExistsResolveAction.Overwrite, SymlinksResolveAction.AsIs, True)
                                Dim strFNameNoExt As String = IO.Path.GetFileNameWithoutExtension(strFinalDestination)
                                Dim strTargetZipFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(strFinalDestination), strFNameNoExt)
                                zipF.ExtractAll(strTargetZipFolder, Options)
                                zipF.Close()
                            End Using
                        Catch ex As Exception
                            eRscMaster.Add("Failed to extract downloaded Client Socket file.")
                            eRscMaster.Add(ex.Message)
                            Continue For
                        End Try

                        Dim strSqlDetailDownloadComplete As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 7 Done', IsDownloadClientSocketFileComplete = 'Y', IsReadyForClientSocketToUpdate = 'Y', ProcessLog = 'Client Socket File extracted.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                        Dim cmdSetDetailDownloadComplete As SmartCommand = New SmartCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadComplete.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadComplete.ExecuteNonQueryCommand(eRscMaster)

                        Dim cmdSetDetailDownloadCompleteGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlDetailDownloadComplete)
                        cmdSetDetailDownloadCompleteGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                        cmdSetDetailDownloadCompleteGES.ExecuteNonQueryCommandAsync(eRscMaster)

                        blnIsReadyForClientSocketToUpdate = True

                    End If
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 8)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 8 of 9..."))
                Application.DoEvents()
                'STEP 8: Auto Update ClientSocket, replace SmartIMSClientSocket.exe and restart SmartIMSClientSocket.exe
                If blnIsReadyForClientSocketToUpdate = True And blnIsClientSocketUpdateComplete = False Then
                    Dim sql As String = "SELECT ClientSocketUpdateStartTime, ClientSocketUpdateStartTime, IsClientSocketUpdateComplete, ClientSocketVersionAfter, IsUpdateProcessComplete, DownloadClientSocketFileName FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    Dim cmd2 As New SqlClient.SqlCommand(sql)
                    cmd2.CommandType = CommandType.Text
                    cmd2.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmd2.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    Dim da2 As New SqlClient.SqlDataAdapter(cmd2)
                    Dim ds2 = New DataSet
                    da2.Fill(ds2, "AcClientSocketPOSUpdateD")
                    Dim dr2 As DataRow = Nothing
                    If ds2.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        dr2 = ds2.Tables("AcClientSocketPOSUpdateD").Rows(0)
                        Dim blnIsS0064ClientSocketUpdateComplete As Boolean = dr2("IsClientSocketUpdateComplete").ToString.Equals("Y")
                        If blnIsS0064ClientSocketUpdateComplete = False Then
                            Dim strTargetX64FileName As String = String.Empty
                            Dim blnIsReadyToUpdate As Boolean = True

                            strTargetX64FileName = strFTPPathClientSocket_x64
                            ' The target's date and time come from parts 3 and 4 of the "/"-split
                            ' x64 path, with the date taken after the "-" in part 3. A path with
                            ' fewer parts throws and ends the run.
                            Dim strArray1() As String = strTargetX64FileName.Split("/")
                            Dim strArray2() As String = strArray1(3).Split("-")
                            Dim strTargetX64_UpdateDate As String = strArray2(1)
                            Dim strTargetX64_UpdateTime As String = strArray1(4)
                            Dim dtTargetFileX64_UpdateDateDateTime As String = String.Format("{0} {1}", strTargetX64_UpdateDate, strTargetX64_UpdateTime)
                            Dim dtCurrentFileX64_UpdateDateDateTime As String = "2024.3 Build 0008"

                            ' The comparison is between strings. For example, "2024.3 Build 0008"
                            ' sorts before "20240315 1030" because '.' sorts before '0', which
                            ' leads to the hand-over branch.
                            If dtCurrentFileX64_UpdateDateDateTime < dtTargetFileX64_UpdateDateDateTime Then

                                Dim strSqlUpdateS0064ClientSocketStartTime As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'STEP 8.1', ClientSocketUpdateStartTime = @ClientSocketUpdateStartTime#t, IsClientSocketUpdateComplete = @IsClientSocketUpdateComplete#s WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                                Dim cmdSetStartUpdateS0064Time As SmartCommand = New SmartCommand(strSqlUpdateS0064ClientSocketStartTime)
                                cmdSetStartUpdateS0064Time.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdSetStartUpdateS0064Time.SetParameter("ClientSocketUpdateStartTime", Now)
                                cmdSetStartUpdateS0064Time.SetParameter("IsClientSocketUpdateComplete", "N")
                                cmdSetStartUpdateS0064Time.ExecuteNonQueryCommand(eRscMaster)

                                Dim cmdSetStartUpdateS0064TimeGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateS0064ClientSocketStartTime)
                                cmdSetStartUpdateS0064TimeGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdSetStartUpdateS0064TimeGES.SetParameter("ClientSocketUpdateStartTime", Now)
                                cmdSetStartUpdateS0064TimeGES.SetParameter("IsClientSocketUpdateComplete", "N")
                                cmdSetStartUpdateS0064TimeGES.ExecuteNonQueryCommand(eRscMaster)

                                Dim strSmartUpdateTransferExeFileName As String = IO.Path.Combine(Application.StartupPath, "SmartUpdateTransfer\SmartUpdateTransfer.exe")

                                Dim strSourceDirectory As String = IO.Path.Combine(IO.Path.GetDirectoryName(dr2("DownloadClientSocketFileName").ToString), IO.Path.GetFileNameWithoutExtension(dr2("DownloadClientSocketFileName").ToString))

                                Dim strTargetDirectory As String = "SmartIMSClientSocket.exe"

                                Dim arguments As String = String.Format("""{0}"" ""{1}""", strSourceDirectory, strTargetDirectory)

                                Try
                                    ' The transfer program receives the quoted source folder and
                                    ' executable name. Application.Exit asks the app to close but
                                    ' returns here, so the rest of the row still runs.
                                    System.Diagnostics.Process.Start(strSmartUpdateTransferExeFileName, arguments)
                                    Application.Exit()
                                Catch ex As Exception
                                    eRscMaster.Add(ex.Message)
                                End Try
                            Else
                                Dim strSqlUpdateS0064ClientSocket As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'Done', ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, ClientSocketVersionAfter = @ClientSocketVersionAfter#s, IsClientSocketUpdateComplete = 'Y', IsUpdateProcessComplete = 'Y' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                                Dim cmdS0064ClientSocket As SmartCommand = New SmartCommand(strSqlUpdateS0064ClientSocket)
                                cmdS0064ClientSocket.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdS0064ClientSocket.SetParameter("ClientSocketUpdateEndTime", Now)
                                cmdS0064ClientSocket.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                                cmdS0064ClientSocket.ExecuteNonQueryCommand(eRscMaster)

                                Dim cmdS0064ClientSocketGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSqlUpdateS0064ClientSocket)
                                cmdS0064ClientSocketGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                                cmdS0064ClientSocketGES.SetParameter("ClientSocketUpdateEndTime", Now)
                                cmdS0064ClientSocketGES.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                                cmdS0064ClientSocketGES.ExecuteNonQueryCommandAsync(eRscMaster)
                                blnIsClientSocketUpdateComplete = True
                                blnIsUpdateProcessComplete = True
                            End If
                        End If
                    End If
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 9)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Step 9 of 9..."))
                Application.DoEvents()
                'STEP 9: After ClientSocket updated, restarted new SmartIMSClientSocket, set mark it complete in POS & GES.
                If blnIsClientSocketUpdateComplete = True And blnIsUpdateProcessComplete = False Then
                    ' Reached on a later run, once IsClientSocketUpdateComplete arrives as 'Y'
                    ' while IsUpdateProcessComplete is still 'N'.
                    Dim strSQLMarkAllAsDone As String = "UPDATE AcClientSocketPOSUpdateD SET ProcessStage = 'Done', ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, ClientSocketVersionAfter = @ClientSocketVersionAfter#s, IsUpdateProcessComplete = 'Y' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"
                    Dim cmdMarkAllAsDone As SmartCommand = New SmartCommand(strSQLMarkAllAsDone)
                    cmdMarkAllAsDone.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdMarkAllAsDone.SetParameter("ClientSocketUpdateEndTime", Now)
                    cmdMarkAllAsDone.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                    cmdMarkAllAsDone.ExecuteNonQueryCommand(eRscMaster)

                    Dim cmdMarkAllAsDoneGES As SmartSQLClientCommand = New SmartSQLClientCommand(strSQLMarkAllAsDone)
                    cmdMarkAllAsDoneGES.SetParameter("AcClientSocketPOSUpdateDID", strAcClientSocketPOSUpdateDID)
                    cmdMarkAllAsDoneGES.SetParameter("ClientSocketUpdateEndTime", Now)
                    cmdMarkAllAsDoneGES.SetParameter("ClientSocketVersionAfter", "2024.3 Build 0008")
                    cmdMarkAllAsDoneGES.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Done."))
                Application.DoEvents()
            Next
        Catch ex As Exception
            eRscMaster.Add(ex.Message)
        End Try

        ' The End entry carries the collected error text when any was recorded.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID))
        End If
    End Sub
    ''' <summary>
    ''' The six control references are set at the start of SynchronizeData. FtpClient_Progress only
    ''' reads them.
    ''' </summary>
    Dim pbarFileDownloadProgress_Reference As ProgressBarControl
    Dim lblFileSizeValue_Reference As LabelControl
    Dim lblFileReceivedValue_Reference As LabelControl
    Dim lblFileRemainingValue_Reference As LabelControl
    Dim lblFileDownloadSpeedValue_Reference As LabelControl
    Dim lblFileEstimatedTimeValue_Reference As LabelControl

    ''' <summary>
    ''' Columns POSUpdateFtpServerAddress, POSUpdateFtpServerPort, POSUpdateFtpServerUserName and
    ''' POSUpdateFtpServerPassword of the .dat's AcApplication table, where present, replace the
    ''' update server's address, port and login given in the code.
    ''' </summary>
    Private Sub ReadFtpSetting(ftpInfo As SmartFtpConnectionInfo)
        Using objXmlDataSet As New DataSet()
            ' The whole embedded dataset file is loaded just to read FTP settings, and it is read
            ' again for every download that calls this method.
            objXmlDataSet.ReadXml(SmartClientEmbeddedDB.Instance.DatasetFile)
            With objXmlDataSet.Tables("AcApplication")
                ' Only the first row of AcApplication is consulted. Each column present replaces
                ' its matching field, and fields without a column keep the values given in code.
                If .Columns.Contains("POSUpdateFtpServerAddress") Then ftpInfo.FtpServerAddress = .Rows(0)("POSUpdateFtpServerAddress").ToString
                ' CInt converts the stored port value whatever its original type in the dataset.
                If .Columns.Contains("POSUpdateFtpServerPort") Then ftpInfo.FtpServerPort = CInt(.Rows(0)("POSUpdateFtpServerPort"))
                If .Columns.Contains("POSUpdateFtpServerUserName") Then ftpInfo.FtpServerUserName = .Rows(0)("POSUpdateFtpServerUserName").ToString
                If .Columns.Contains("POSUpdateFtpServerPassword") Then ftpInfo.FtpServerPassword = .Rows(0)("POSUpdateFtpServerPassword").ToString
            End With
        End Using
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clause on FtpClient_Progress attach to each new instance
    ''' assigned here.
    ''' </summary>
    Private WithEvents FtpClient As Atp.Net.Ftp
    ''' <summary>
    ''' The remote file size of the download in progress. It is set before the transfer starts and
    ''' used to compute the remaining bytes.
    ''' </summary>
    Private _remoteFileSize As Long
    ''' <summary>
    ''' The length of the local file before the resume began, or 0 when no file existed. It is added
    ''' to the bytes transferred so totals describe the whole file.
    ''' </summary>
    Private _localDownloadedFileSize As Long
    ''' <summary>
    ''' Returns the size measured by the most recent GetFileLength call, from either the POS or the
    ''' client socket download.
    ''' </summary>
    Public ReadOnly Property RemoteFileSize As Long
        Get
            Return _remoteFileSize
        End Get
    End Property

    ''' <summary>
    ''' Each member's position is the power of 1024 that ConvertBytes divides by: B = 0, KB = 1, and
    ''' so on up to YI = 8.
    ''' </summary>
    Enum convTo
        B
        KB
        MB
        GB
        TB
        PB
        EB
        ZI
        YI
    End Enum
    ''' <summary>
    ''' Divides the byte count by 1024 raised to the unit's position. For example, 1,536 bytes in KB
    ''' is 1536 / 1024 = 1.5, and 1,572,864 bytes in MB is 1.5.
    ''' </summary>
    Function ConvertBytes(ByVal bytes As Long, ByVal convertTo As convTo) As Double
        If [Enum].IsDefined(GetType(convTo), convertTo) Then
            ' Uses floating-point division and power, so the result keeps fractional units rather
            ' than truncating.
            Return bytes / (1024 ^ convertTo)
        Else
            ' -1 marks an undefined unit value. ConvertSize passes only named members, so it never
            ' sees this value.
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Formats a byte count as the largest unit below 1024 units, followed by the exact count with
    ''' thousands separators. Bytes and KB are shown as whole numbers, and MB to TB to one decimal
    ''' place. Sizes of 1 PB or more produce the error text.
    ''' </summary>
    Public Function ConvertSize(ByVal fileSize As Long) As String
        ' Each threshold is 1024 times the one before it: KB = 1,024, MB = 1,048,576, GB =
        ' 1,073,741,824. All of them fit in a Long.
        Dim toKB As Long = 1024
        Dim toMB As Long = 1024 * toKB
        Dim toGB As Long = 1024 * toMB
        Dim toTB As Long = 1024 * toGB
        Dim toPB As Long = 1024 * toTB
        Dim result, error_message As String
        error_message = "File Size Error. Please Retry."
        result = String.Empty
        Dim converted As Double
        Dim _seperated As String
        ' A negative size also lands here, since it is below 1,024. For example, -500 becomes
        ' "-500 bytes (-500 bytes)".
        If fileSize < toKB Then
            converted = ConvertBytes(fileSize, convTo.B)
            If converted = -1 Then
                result = error_message
            Else
                _seperated = Format$(fileSize, "#,##0")
                ' In this branch both numbers show the same byte count, once rounded and once with
                ' separators.
                result = String.Format("{0} bytes ({1} bytes)", Math.Round(converted), _seperated)
            End If
        ElseIf fileSize >= toKB And fileSize < toMB Then
            converted = ConvertBytes(fileSize, convTo.KB)
            If converted = -1 Then
                result = error_message
            Else
                _seperated = Format$(fileSize, "#,##0")
                ' Math.Round with no digits rounds halves to the even number. So 2,560 bytes (2.5
                ' KB) shows as "2 KB (2,560 bytes)" and 3,584 bytes (3.5 KB) as "4 KB (3,584
                ' bytes)".
                result = String.Format("{0} KB ({1} bytes)", Math.Round(converted), _seperated)
            End If
        ElseIf fileSize >= toMB And fileSize < toGB Then
            converted = ConvertBytes(fileSize, convTo.MB)
            If converted = -1 Then
                result = error_message
            Else
                _seperated = Format$(fileSize, "#,##0")
                ' One decimal place: 1,572,864 bytes becomes "1.5 MB (1,572,864 bytes)". The
                ' separator characters follow the current culture through Format$.
                result = String.Format("{0} MB ({1} bytes)", Math.Round(converted, 1), _seperated)
            End If
        ElseIf fileSize >= toGB And fileSize < toTB Then
            converted = ConvertBytes(fileSize, convTo.GB)
            If converted = -1 Then
                result = error_message
            Else
                _seperated = Format$(fileSize, "#,##0")
                result = String.Format("{0} GB ({1} bytes)", Math.Round(converted, 1), _seperated)
            End If
        ElseIf fileSize >= toTB And fileSize < toPB Then
            converted = ConvertBytes(fileSize, convTo.TB)
            If converted = -1 Then
                result = error_message
            Else
                _seperated = Format$(fileSize, "#,##0")
                result = String.Format("{0} TB ({1} bytes)", Math.Round(converted, 1), _seperated)
            End If
        Else
            ' Reached only for sizes of 1 PB or more, since every smaller non-negative or negative
            ' size matched a branch above.
            result = "File Size Error. Please Retry."
        End If

        Return result
    End Function

    ''' <summary>
    ''' Raised by the FTP client during a transfer. It pushes percentage, totals, speed, time left
    ''' and bytes remaining to the controls saved by SynchronizeData, and the Try stops a failing UI
    ''' update from ending the download.
    ''' </summary>
    Private Sub FtpClient_Progress(ByVal sender As Object, ByVal e As Atp.IO.FileSystemProgressEventArgs) Handles FtpClient.Progress
        Try
            ' The file bar is set to a 0 to 100 range on every event, so e.Percentage can be used
            ' as its position directly.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarFileDownloadProgress_Reference, 100)
            InvokeIfRequired_pbarMaster_SetPosition(pbarFileDownloadProgress_Reference, e.Percentage)
            ' Received bytes include the resumed part. With a local file of 4,000,000 bytes and
            ' 1,000,000 transferred this session, it shows 5,000,000 bytes, formatted as "4.8 MB
            ' (5,000,000 bytes)".
            InvokeIfRequired_lblProgressStatus(lblFileReceivedValue_Reference, ConvertSize(e.BytesTransferred + _localDownloadedFileSize))
            InvokeIfRequired_lblProgressStatus(lblFileDownloadSpeedValue_Reference, ConvertSize(e.BytesPerSecond))
            InvokeIfRequired_lblProgressStatus(lblFileEstimatedTimeValue_Reference, e.RemainingTime.ToString())
            ' Remaining is remote size minus this session's bytes minus the resumed part. For a
            ' 10,000,000-byte file in the example above, that is 10,000,000 - 1,000,000 -
            ' 4,000,000 = 5,000,000 bytes.
            InvokeIfRequired_lblProgressStatus(lblFileRemainingValue_Reference, ConvertSize(_remoteFileSize - e.BytesTransferred - _localDownloadedFileSize))
            ' Lets the form repaint between progress events while the transfer blocks the calling
            ' thread.
            Application.DoEvents()
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub

End Class
