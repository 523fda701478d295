Imports DevExpress.Data.NetCompatibility.Extensions
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports DevExpress.Utils.Design
Imports System.Text
Imports System.IO
Imports Atp.IO
Imports DevExpress.Data.Filtering

''' <summary>
''' Runs a resumable update pipeline for each row that pfSyncAcClientSocketPOSUpdateMSelect returns
''' for this client socket. The steps copy the request across database channels, record product and
''' license details, and download and unpack a product archive and a client socket archive over FTP.
''' They then collect the POS update result from the SmartSQLClient connection and may launch an
''' external updater. Progress appears on DevExpress controls passed in by the caller. Each step is
''' gated by Y/N columns on the row, so a later run picks up at the first unfinished step.
''' </summary>
Public Class SyncPOSUpdate
    Inherits SmartSync
    ''' <summary>
    ''' Declared WithEvents so FtpClient_Progress is attached through its Handles clause. Each
    ''' download step assigns a fresh Atp.Net.Ftp instance here. Assigning to a WithEvents field
    ''' moves the handler to the new object, so progress events always come from the download that
    ''' is running now.
    ''' </summary>
    Private WithEvents FtpClient As Atp.Net.Ftp
    ''' <summary>
    ''' Per-file progress bar kept by SynchronizeData. FtpClient_Progress sets its maximum to 100
    ''' and its position to the transfer percentage, so it must be assigned before any download
    ''' starts.
    ''' </summary>
    Private pbarFileDownloadProgress_Reference As DevExpress.XtraEditors.ProgressBarControl
    ''' <summary>
    ''' Label that receives the formatted remote file size when each download begins, before the
    ''' first progress event arrives.
    ''' </summary>
    Private lblFileSizeValue_Reference As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Label for bytes received: the event's transferred count plus the length already on disk when
    ''' the download began.
    ''' </summary>
    Private lblFileReceivedValue_Reference As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Label for bytes still to fetch: remote size minus transferred bytes minus the length that
    ''' was already on disk.
    ''' </summary>
    Private lblFileRemainingValue_Reference As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Label for the transfer rate from each progress event, formatted with ConvertSize like the
    ''' other sizes.
    ''' </summary>
    Private lblFileDownloadSpeedValue_Reference As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Label for the remaining-time value from each progress event, shown with that value's own
    ''' ToString.
    ''' </summary>
    Private lblFileEstimatedTimeValue_Reference As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Length of the remote file, read with GetFileLength just before each transfer.
    ''' FtpClient_Progress subtracts from it to show what remains. RemoteFileSize returns the last
    ''' value read, or 0 before any download has run on this instance.
    ''' </summary>
    Private _remoteFileSize As Int64
    ''' <summary>
    ''' Length of the destination file found on disk just before a transfer, or 0 when none exists.
    ''' The transfer is started with ResumeDownloadFile, so the progress handler adds this length to
    ''' the event's byte count. Example: a 4,194,304-byte partial file plus 2,097,152 transferred
    ''' bytes shows as 6 MB received.
    ''' </summary>
    Private _localDownloadedFileSize As Int64
    ''' <summary>
    ''' Only stores the caller's choice in the inherited IsFreshDownloadAll member. The UI
    ''' references and the FTP client stay unset until SynchronizeData and a download step assign
    ''' them.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Entry point. It first keeps the per-file progress controls in fields, because the Progress
    ''' handler has no other route to them. It then runs the pipeline with the master bar, the
    ''' status label and the caller's error list. Failures inside the row loop are collected in
    ''' eRscMaster rather than thrown, so the caller should check its Count afterwards.
    ''' </summary>
    Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList, pbarFileDownloadProgress As DevExpress.XtraEditors.ProgressBarControl, lblFileSizeValue As DevExpress.XtraEditors.LabelControl, lblFileReceivedValue As DevExpress.XtraEditors.LabelControl, lblFileRemainingValue As DevExpress.XtraEditors.LabelControl, lblFileDownloadSpeedValue As DevExpress.XtraEditors.LabelControl, lblFileEstimatedTimeValue As DevExpress.XtraEditors.LabelControl)
        pbarFileDownloadProgress_Reference = pbarFileDownloadProgress
        lblFileSizeValue_Reference = lblFileSizeValue
        lblFileReceivedValue_Reference = lblFileReceivedValue
        lblFileRemainingValue_Reference = lblFileRemainingValue
        lblFileDownloadSpeedValue_Reference = lblFileDownloadSpeedValue
        lblFileEstimatedTimeValue_Reference = lblFileEstimatedTimeValue
        ' Starts the V2 pipeline. The field assignments above must come first, or the Progress
        ' handler would have no controls to update during the first download.
        SyncPOSUpdate_V2(pbarMaster, lblProgressStatus, eRscMaster)
    End Sub
    ''' <summary>
    ''' Takes every row from pfSyncAcClientSocketPOSUpdateMSelect through nine ordered steps. Each
    ''' step reads its ready and done flags from the row and runs only when ready and not done. It
    ''' then writes its new stage to both database channels and sets a local ready flag, so the next
    ''' step can run in the same pass. A step that stops early leaves its flags unchanged, so the
    ''' next call starts there again. SyncPOSUpdate_V2 runs the same steps.
    ''' </summary>
    Private Sub SyncPOSUpdate_V1(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start and end entries share one title built from SyncProcessBatchID, so the two
        ' entries of a run can be matched in the log.
        SmartFileLogger.Instance.WriteToLog("Start",
                                      String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID),
                                      "", "")

        ' Runs once per call, before the rows are fetched and before any step touches the
        ' SmartSQLClient connection.
        SmartUpdaterInfo.CreateClientSocketPOSUpdateToPOSDB()

        ' The suffix after # matches the kind of value bound: #s is used with string values, while
        ' #t and #d appear further down with Date values.
        Dim oCmd As New SmartCommand("Exec pfSyncAcClientSocketPOSUpdateMSelect @AcClientSocketID#s")
        oCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        ' Stored in the inherited dtServerData. The loop treats each returned row as one update
        ' request, in the order the procedure returns them. That order matters, because step 1
        ' keeps only the row at the first position.
        dtServerData = oCmd.ExecuteDataTable(eRscMaster)
        ' One-based position of the current row. It counts every row, initiated or not, and step 1
        ' compares it with 1.
        Dim iCount As Integer = 0


        ' The master bar counts steps, not rows: position 0 of 9 here, then 1 to 9 as a row passes
        ' through the steps. It restarts at 1 for the next row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Status:")
        ' Lets the form process pending messages, so the reset bar and status text repaint while
        ' this method keeps the thread busy.
        System.Windows.Forms.Application.DoEvents()
        ' One Try wraps the whole loop. An exception in any step, such as a failed FTP connect or
        ' a DBNull Sysparam date, adds its message to eRscMaster and ends processing of every
        ' remaining row, not just the current one.
        Try
            For Each row As DataRow In dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 1 of 9...")
                System.Windows.Forms.Application.DoEvents()
                iCount += 1

                ' Row values read once per pass. The detail ID keys every UPDATE below, the master
                ' ID is filled only by step 1, and the FTP path columns hold remote file paths
                ' used by the download steps.
                Dim AcClientSocketPOSUpdateDID As String = row("AcClientSocketPOSUpdateDID").ToString()
                Dim AcClientSocketPOSUpdateMID As String = String.Empty
                Dim iFtpPath_TouchPOS As String = row("FTPPathTouchPOS").ToString()
                Dim iFtpPath_TouchFNB As String = row("FTPPathTouchFNB").ToString()
                Dim iFtpPath_ClientSocket As String = row("FTPPathClientSocket").ToString()
                Dim iFtpPath_ClientSocketX64 As String = row("FTPPathClientSocketX64").ToString()

                ' Flags are stored as text, and only an exact 'Y' counts as true. 'N', lower-case
                ' 'y', an empty string and DBNull (whose ToString is empty) all read as false.
                Dim iIsUpdateProcessInitiated As Boolean = (row("IsUpdateProcessInitiated").ToString().Equals("Y"))
                Dim iIsReadyForUploadProductInfoBefore As Boolean = (row("IsReadyForUploadProductInfoBefore").ToString().Equals("Y"))

                'Step 1 - Initiate the POS Update Process
                If Not iIsUpdateProcessInitiated Then
                    ' Looks up the master row that owns this detail row through the detail's
                    ' AcClientSocketPOSUpdateMID. If no master exists, the master ID stays empty
                    ' and drSelectCheckIsUpdateProcess stays Nothing.
                    Dim oCmdSelectCheckIsUpdateProcess As New SmartCommand("SELECT a.* FROM AcClientSocketPOSUpdateM a WHERE EXISTS (SELECT 1 FROM AcClientSocketPOSUpdateD x WHERE x.AcClientSocketPOSUpdateMID = a.AcClientSocketPOSUpdateMID AND x.AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s)")
                    oCmdSelectCheckIsUpdateProcess.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    Dim dtSelectCheckIsUpdateProcess As DataTable = oCmdSelectCheckIsUpdateProcess.ExecuteDataTable(eRscMaster)
                    Dim drSelectCheckIsUpdateProcess As DataRow = Nothing
                    If dtSelectCheckIsUpdateProcess.Rows.Count > 0 Then
                        drSelectCheckIsUpdateProcess = dtSelectCheckIsUpdateProcess.Rows(0)
                        AcClientSocketPOSUpdateMID = drSelectCheckIsUpdateProcess("AcClientSocketPOSUpdateMID").ToString()
                    End If
                    ' Only the row at position 1 can start a new update. Any later row not yet
                    ' initiated is closed as Skipped, with IsUpdateProcessComplete = 'Y', on both
                    ' channels. Rows already initiated never reach this check, so they continue
                    ' whatever their position. Example: with three uninitiated rows, the first is
                    ' started and the second and third are skipped.
                    If iCount > 1 Then
                        Dim sql As String = "UPDATE AcClientSocketPOSUpdateD SET IsUpdateProcessComplete = 'Y', ProcessStage = 'Skipped', ProcessLog='Skipped due to old request.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        Dim oCmdUpdateStage As New SmartCommand(sql)
                        oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                        ' Every stage change in this method is written twice. It goes
                        ' synchronously through SmartCommand, then through SmartSQLClientCommand
                        ' with ExecuteNonQueryCommandAsync, whose completion this code does not
                        ' wait for.
                        Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sql)
                        oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)
                        ' Leaves steps 2 to 9 untouched for the row that was just closed.
                        Continue For
                    Else

                        'Copy to local
                        Dim oCmdSelectAcClientSocketPOSUpdateD As New SmartCommand("SELECT * FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                        oCmdSelectAcClientSocketPOSUpdateD.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        ' The complete detail row, read through SmartCommand, is the source for
                        ' the copy made below. It stays Nothing when the ID is not found.
                        Dim dtSelectAcClientSocketPOSUpdateD As DataTable = oCmdSelectAcClientSocketPOSUpdateD.ExecuteDataTable(eRscMaster)
                        Dim drSelectAcClientSocketPOSUpdateD As DataRow = Nothing
                        If dtSelectAcClientSocketPOSUpdateD.Rows.Count > 0 Then
                            drSelectAcClientSocketPOSUpdateD = dtSelectAcClientSocketPOSUpdateD.Rows(0)
                        End If

                        'Delete from server, keep in local db
                        Dim sqlDeleteServer As New StringBuilder
                        sqlDeleteServer.AppendLine("DELETE AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                        sqlDeleteServer.AppendLine("DELETE AcClientSocketPOSUpdateM WHERE AcClientSocketPOSUpdateMID = @AcClientSocketPOSUpdateMID#s")
                        ' Removes the detail and its master on the SmartSQLClient channel before
                        ' fresh copies are inserted below, so the inserts act as a replace. The
                        ' inserts use a separate SqlDataAdapter on
                        ' SmartSQLClient.Instance.SmartSQLClientConnection.
                        Dim oCmdAsyncSQLSerDeleteServer As New SmartSQLClientCommand(sqlDeleteServer.ToString)
                        oCmdAsyncSQLSerDeleteServer.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerDeleteServer.SetParameter("AcClientSocketPOSUpdateMID", AcClientSocketPOSUpdateMID)
                        oCmdAsyncSQLSerDeleteServer.ExecuteNonQueryCommandAsync(eRscMaster)

                        'UPDATE OR INSERT ---------------------------------------------
                        'AcClientSocketPOSUpdateM
                        Dim sqlAcClientSocketPOSUpdateM As String = "SELECT * FROM AcClientSocketPOSUpdateM WHERE 1 = 2"
                        ' WHERE 1 = 2 returns no rows but still gives the adapter the table's
                        ' column schema. Both the empty DataSet table and the SqlCommandBuilder
                        ' below rely on that schema.
                        Dim adapterAcClientSocketPOSUpdateM As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sqlAcClientSocketPOSUpdateM, SmartSQLClient.Instance.SmartSQLClientConnection)
                        Dim dsAcClientSocketPOSUpdateM As New DataSet
                        adapterAcClientSocketPOSUpdateM.Fill(dsAcClientSocketPOSUpdateM, "AcClientSocketPOSUpdateM")
                        ' SqlCommandBuilder derives INSERT and UPDATE statements from the
                        ' adapter's SELECT. Update runs only the insert here, because the single
                        ' row added below is in the Added state.
                        Dim cmdBuilderAcClientSocketPOSUpdateM As New SqlClient.SqlCommandBuilder(adapterAcClientSocketPOSUpdateM)
                        adapterAcClientSocketPOSUpdateM.InsertCommand = cmdBuilderAcClientSocketPOSUpdateM.GetInsertCommand()
                        adapterAcClientSocketPOSUpdateM.UpdateCommand = cmdBuilderAcClientSocketPOSUpdateM.GetUpdateCommand()
                        Dim rowAcClientSocketPOSUpdateM As DataRow = dsAcClientSocketPOSUpdateM.Tables("AcClientSocketPOSUpdateM").NewRow()
                        ' Fills the new row from the master row fetched through SmartCommand,
                        ' carrying that row's values across to the SmartSQLClient connection.
                        SmartLib.DBCopyDataRowToDataRowWithColumnExists(drSelectCheckIsUpdateProcess, rowAcClientSocketPOSUpdateM)
                        dsAcClientSocketPOSUpdateM.Tables("AcClientSocketPOSUpdateM").Rows.Add(rowAcClientSocketPOSUpdateM)
                        ' Sends one INSERT for the Added row. If it throws, for example on a key
                        ' conflict, the outer Try stops all remaining rows. Step 1 is then still
                        ' unmarked, so the next run repeats it.
                        adapterAcClientSocketPOSUpdateM.Update(dsAcClientSocketPOSUpdateM, "AcClientSocketPOSUpdateM")

                        'AcClientSocketPOSUpdateD
                        Dim sqlAcClientSocketPOSUpdateD As String = "SELECT * FROM AcClientSocketPOSUpdateD WHERE 1 = 2"
                        Dim adapterAcClientSocketPOSUpdateD As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sqlAcClientSocketPOSUpdateD, SmartSQLClient.Instance.SmartSQLClientConnection)
                        Dim dsAcClientSocketPOSUpdateD As New DataSet
                        adapterAcClientSocketPOSUpdateD.Fill(dsAcClientSocketPOSUpdateD, "AcClientSocketPOSUpdateD")
                        Dim cmdBuilderAcClientSocketPOSUpdateD As New SqlClient.SqlCommandBuilder(adapterAcClientSocketPOSUpdateD)
                        adapterAcClientSocketPOSUpdateD.InsertCommand = cmdBuilderAcClientSocketPOSUpdateD.GetInsertCommand()
                        adapterAcClientSocketPOSUpdateD.UpdateCommand = cmdBuilderAcClientSocketPOSUpdateD.GetUpdateCommand()
                        Dim rowAcClientSocketPOSUpdateD As DataRow = dsAcClientSocketPOSUpdateD.Tables("AcClientSocketPOSUpdateD").NewRow()
                        ' Same pattern for the detail row, which carries
                        ' AcClientSocketPOSUpdateMID as the lookup query shows. Its copy is
                        ' inserted after the master copy.
                        SmartLib.DBCopyDataRowToDataRowWithColumnExists(drSelectAcClientSocketPOSUpdateD, rowAcClientSocketPOSUpdateD)
                        dsAcClientSocketPOSUpdateD.Tables("AcClientSocketPOSUpdateD").Rows.Add(rowAcClientSocketPOSUpdateD)
                        adapterAcClientSocketPOSUpdateD.Update(dsAcClientSocketPOSUpdateD, "AcClientSocketPOSUpdateD")


                        'Set IsUpdateProcessInitiated to Complete
                        Dim sqlUpdateStage As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "IsUpdateProcessInitiated = 'Y', " _
                                & "IsReadyForUploadProductInfoBefore ='Y', " _
                                & "ProcessStage = 'STEP 1 Done' " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Closes step 1 and opens step 2 in one statement. The copies above were
                        ' taken before these flags changed, so the copied detail holds the old
                        ' flag values until the SmartSQLClientCommand below applies the same
                        ' UPDATE to it.
                        Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                        oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                        oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Lets step 2 run in this pass instead of waiting for the flag to be read
                        ' back on the next call.
                        iIsReadyForUploadProductInfoBefore = True

                    End If
                End If

                'Step 2 - Collect product version and update the database as source of info
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 2)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 2 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Flags for steps 2 and 3 come from the row as fetched at the start, so they
                ' describe the state before this pass; earlier steps override them through local
                ' variables.
                Dim iIsUploadProductInfoBeforeComplete As Boolean = (row("IsUploadProductInfoBeforeComplete").ToString().Equals("Y"))
                Dim iIsReadyForDownloadFile As Boolean = (row("IsReadyForDownloadFile").ToString().Equals("Y"))
                ' Runs when step 1 finished now or on an earlier call and the before-update
                ' product details have not been recorded yet.
                If iIsReadyForUploadProductInfoBefore And Not iIsUploadProductInfoBeforeComplete Then

                    Dim sqlUpdateProcessName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' Product name is the AcSmartUpdater entry with the highest ProductVersion.
                    ' The scalar runs after Sysparam is filled, and Convert.ToString turns a
                    ' missing row or NULL into an empty string, which sends the lookup below to
                    ' its fallback branch.
                    Dim oCmdUpdateProcessName As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlUpdateProcessName, SmartSQLClient.Instance.SmartSQLClientConnection)

                    Dim sql As String = "SELECT * FROM Sysparam"
                    ' Only the first Sysparam row is used. Its ParamValue becomes the version and
                    ' its UpgradeDate the upgrade date.
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sql, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As DataSet = New DataSet
                    adp.Fill(ds, "Sysparam")

                    Dim drPOSVersioning As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        drPOSVersioning = ds.Tables("Sysparam").Rows(0)
                    End If

                    Dim ProductNameBefore As String = Convert.ToString(oCmdUpdateProcessName.ExecuteScalar())
                    Dim ProductVersionBefore As String = String.Empty
                    ' Defaults used when Sysparam has no rows: empty version text and a fixed
                    ' early date, so the UPDATE below always has values to bind.
                    Dim ProductUpgradeDateBefore As Date = New Date(1899, 1, 1)
                    Dim ClientSocketVersionBefore As String = String.Empty
                    If Not IsNothing(drPOSVersioning) Then
                        ProductVersionBefore = drPOSVersioning("ParamValue").ToString()
                        ' Convert.ToDateTime throws on a DBNull UpgradeDate. That exception ends
                        ' the whole row loop through the outer Try, before step 2 is marked done.
                        ProductUpgradeDateBefore = Convert.ToDateTime(drPOSVersioning("UpgradeDate"))
                        ' The client socket version before the update is the version literal
                        ' written in this code, not a value read from either database. It is set
                        ' only when Sysparam had a row.
                        ClientSocketVersionBefore = "2025.3 Build 0002"
                    End If

                    ' Picks which license record to load from the product name, compared in lower
                    ' case. The third recognised name loads the same license as the first.
                    If ProductNameBefore.ToLower.Equals("touchpos") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    ElseIf ProductNameBefore.ToLower.Equals("touchfnb") Then
                        SmartLicenseData.FindLicenseInfo("TouchFNB")
                    ElseIf ProductNameBefore.ToLower.Equals("touchpos_caring") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    Else
                        ' For an unrecognised or empty name, it loads the first license and, if
                        ' SmartLicenseInfo.Instance reports it not activated, loads the second.
                        ' The values used below are read from SmartLicenseData.Instance.
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                        If Not SmartLicenseInfo.Instance.ProductIsActivate Then
                            SmartLicenseData.FindLicenseInfo("TouchFNB")
                        End If
                    End If
                    ' When not activated, the code records the literal EVALUATION key, an empty
                    ' cover key and a far-future cover expiry date. Otherwise all three come from
                    ' the loaded license data.
                    Dim productActivated As Boolean = SmartLicenseData.Instance.ProductIsActivate
                    Dim ProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim ProductSerialKey As String = "EVALUATION"
                    Dim ProductCoverSerialKey As String = String.Empty
                    If productActivated Then
                        ProductSerialKey = SmartLicenseData.Instance.ProductSerialKey
                        ProductCoverExpiryDate = SmartLicenseData.Instance.CoverExpiryDate
                        ProductCoverSerialKey = SmartLicenseData.Instance.CoverProductSerialKey
                    End If


                    'Set IsUploadProductInfoBeforeComplete to Complete
                    Dim sqlUpdateStage As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "IsUploadProductInfoBeforeComplete = 'Y', " _
                            & "IsReadyForDownloadFile = 'Y', " _
                            & "ProcessStage = 'STEP 2 Done', " _
                            & "ProductName = @ProductName#s, " _
                            & "ProductVersionBefore = @ProductVersionBefore#s, " _
                            & "ProductUpgradeDateBefore = @ProductUpgradeDateBefore#t, " _
                            & "ClientSocketVersionBefore = @ClientSocketVersionBefore#s, " _
                            & "ProductCoverExpiryDate = @ProductCoverExpiryDate#d, " _
                            & "ProductSerialKey = @ProductSerialKey#s, " _
                            & "ProductCoverSerialKey = @ProductCoverSerialKey#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' One statement closes step 2, opens step 3 and stores the product name,
                    ' before-values and license fields. The same eight parameters are bound on
                    ' both channel commands.
                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ProductName", ProductNameBefore)
                    oCmdUpdateStage.SetParameter("ProductVersionBefore", ProductVersionBefore)
                    oCmdUpdateStage.SetParameter("ProductUpgradeDateBefore", ProductUpgradeDateBefore)
                    oCmdUpdateStage.SetParameter("ClientSocketVersionBefore", ClientSocketVersionBefore)
                    oCmdUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductName", ProductNameBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductVersionBefore", ProductVersionBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductUpgradeDateBefore", ProductUpgradeDateBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketVersionBefore", ClientSocketVersionBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Allows the product download in step 3 to start in this pass.
                    iIsReadyForDownloadFile = True
                End If

                'Step 3 - Download TouchPOS FTP
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 3)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 3 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 3 runs while the package is ready and IsDownloadFileComplete is not 'Y'. A
                ' failed transfer or extraction leaves that flag unset, so each later call tries
                ' again.
                Dim iIsDownloadFile As Boolean = (row("IsDownloadFileComplete").ToString().Equals("Y"))
                Dim iIsReadyForPOSToUpdate As Boolean = (row("IsReadyForPOSToUpdate").ToString().Equals("Y"))
                If iIsReadyForDownloadFile And Not iIsDownloadFile Then

                    'Connect to server
                    'Ftp Info ------------------------
                    Dim ftpConnectionInfo As SmartFtpConnectionInfo = New SmartFtpConnectionInfo()

                    ' Connection settings are assigned in code here and passed to Connect and
                    ' Authenticate below; each run of this step builds a new client.
                    ftpConnectionInfo.FtpServerAddress = "ftp.updates.example"
                    ftpConnectionInfo.FtpServerPort = 21
                    ftpConnectionInfo.FtpServerUserName = "<FTP_USER_NAME>"
                    ftpConnectionInfo.FtpServerPassword = "<FTP_PASSWORD>"

                    'Connection -------------------------
                    FtpClient = New Atp.Net.Ftp

                    'set the ftp speed properties
                    '0 means there is no limit
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0

                    'Set to passive mode
                    'Passive mode compatible nat and firewall, while active mode doesn't
                    FtpClient.Passive = True

                    'set connection timeout
                    'when timeount,an exception throw.
                    'setting the timeout to -1 disables the timeout option
                    FtpClient.Timeout = 3 * 60 * 1000

                    ' The timeout set above is 3 × 60 × 1000 = 180,000, which is three minutes
                    ' when read as milliseconds. Keep-alive during transfers is switched off.
                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600

                    'The text file will be automatically converted by ftp. 
                    'In this case Atp.Net.FtpClient.TransferType will can't effective. 
                    'If you don't feel comfortable with this potential conversion,try using the binary transfer type. 
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    ' The binary transfer type set above keeps archive bytes unchanged, which the
                    ' zip extraction depends on. UTF-8 is used for the text sent to the server,
                    ' such as paths.
                    FtpClient.Encoding = System.Text.Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    'Ftp File Logic -------------------------
                    'Connect
                    FtpClient.Connect(ftpConnectionInfo.FtpServerAddress, ftpConnectionInfo.FtpServerPort)

                    'Authenticate
                    FtpClient.Authenticate(ftpConnectionInfo.FtpServerUserName, ftpConnectionInfo.FtpServerPassword)

                    Dim sqlUpdateProcessName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' The product name is queried again instead of reusing step 2's value, since
                    ' step 2 may have completed on an earlier call. It decides which row path is
                    ' downloaded.
                    Dim ProductName As String = Convert.ToString(New SqlClient.SqlCommand(sqlUpdateProcessName, SmartSQLClient.Instance.SmartSQLClientConnection).ExecuteScalar())
                    Dim SourcePath As String = String.Empty
                    ' Archives go into an Offline Updates\Upgrade folder under the startup
                    ' directory, created on first use. Product and client socket downloads share
                    ' this folder.
                    Dim DestinationPath As String = Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If Not Directory.Exists(DestinationPath) Then
                        Directory.CreateDirectory(DestinationPath)
                    End If
                    Dim this_ftp_real_transfer_total_bytes As Int64 = 0
                    ' Maps the upper-cased product name to the row's FTP path, and the third
                    ' recognised name reuses the first product's path. Any other name leaves
                    ' SourcePath empty, and unlike the license lookup this mapping has no
                    ' fallback.
                    If ProductName.ToUpper.Equals("TOUCHPOS") Then
                        SourcePath = iFtpPath_TouchPOS
                    ElseIf ProductName.ToUpper.Equals("TOUCHFNB") Then
                        SourcePath = iFtpPath_TouchFNB
                    ElseIf ProductName.ToUpper.Equals("TOUCHPOS_CARING") Then
                        SourcePath = iFtpPath_TouchPOS
                    End If

                    Dim SourceFile As String = Path.GetFileName(SourcePath)
                    ' The local file keeps the remote file name. Example: a path ending in pkg.zip
                    ' is saved as Offline Updates\Upgrade\pkg.zip.
                    Dim DestinationFile As String = Path.Combine(DestinationPath, SourceFile)

                    ' The remote length is read before the transfer, so the size label and the
                    ' remaining-bytes figure in FtpClient_Progress have a total to work from.
                    _remoteFileSize = FtpClient.GetFileLength(SourcePath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))

                    ' A file left by an interrupted earlier attempt is measured, so progress
                    ' figures include the bytes already present.
                    Dim _fileInfo As System.IO.FileInfo = New System.IO.FileInfo(DestinationFile)
                    If _fileInfo.Exists Then
                        _localDownloadedFileSize = _fileInfo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If

                    Dim sqlStep3 As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 3.1', " _
                            & "DownloadFileStartTime = @DownloadFileStartTime#t, " _
                            & "DownloadedFileName = @DownloadedFileName#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Stage 3.1 records the start time and local path on both channels before any
                    ' bytes move. If the process stops mid-transfer, the row is left at STEP 3.1.
                    Dim oCmdStep3 As New SmartCommand(sqlStep3)
                    oCmdStep3.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdStep3.SetParameter("DownloadFileStartTime", Now)
                    oCmdStep3.SetParameter("DownloadedFileName", DestinationFile)
                    oCmdStep3.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerStep3 As New SmartSQLClientCommand(sqlStep3)
                    oCmdAsyncSQLSerStep3.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerStep3.SetParameter("DownloadFileStartTime", Now)
                    oCmdAsyncSQLSerStep3.SetParameter("DownloadedFileName", DestinationFile)
                    oCmdAsyncSQLSerStep3.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Downloading POS file...")
                    ' Progress events reach FtpClient_Progress while this call runs. Its return
                    ' value is compared with -1 below to decide between failure and success.
                    this_ftp_real_transfer_total_bytes = FtpClient.ResumeDownloadFile(SourcePath, DestinationFile)

                    ' On -1 the partial file is deleted, so the next attempt starts from zero. No
                    ' stage column changes, so the row stays at STEP 3.1 without
                    ' IsDownloadFileComplete. A delete error is only recorded.
                    If this_ftp_real_transfer_total_bytes = -1 Then
                        If File.Exists(DestinationFile) Then
                            Try
                                File.Delete(DestinationFile)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf this_ftp_real_transfer_total_bytes <> -1 Then
                        ' Any other return value, including 0, is treated as a finished transfer.
                        ' The stage moves to 3.2 with the end time before extraction starts.
                        Dim sqlStep3b As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 3.2', " _
                            & "DownloadFileEndTime = @DownloadFileEndTime#t, " _
                            & "ProcessLog='Extracting file...' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        Dim oCmdStep3b As New SmartCommand(sqlStep3b)
                        oCmdStep3b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep3b.SetParameter("DownloadFileEndTime", Now)
                        oCmdStep3b.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep3b As New SmartSQLClientCommand(sqlStep3b)
                        oCmdAsyncSQLSerStep3b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep3b.SetParameter("DownloadFileEndTime", Now)
                        oCmdAsyncSQLSerStep3b.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Blocks this thread for 3000 ms, three seconds, between recording the end
                        ' of the download and opening the archive.
                        Threading.Thread.Sleep(3000)

                        'Extract
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Extracting POS file...")
                            System.Windows.Forms.Application.DoEvents()

                            ' Opens the archive and disposes it when the Using block ends.
                            ' Extraction goes into a sibling folder named after the file without
                            ' its extension, for example Upgrade\pkg.zip into Upgrade\pkg.
                            Using ZipObj As New ComponentSoft.Compression.Zip(DestinationFile)
                                Dim ExtractOptions As New ComponentSoft.IO.TransferOptions(False, True, True)
                                Dim FolderName As String = System.IO.Path.GetFileNameWithoutExtension(DestinationFile)
                                Dim DestinationFolder As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(DestinationFile), FolderName)
                                ZipObj.ExtractAll(DestinationFolder, ExtractOptions)
                                ZipObj.Close()
                            End Using
                        Catch ex As Exception
                            ' Extraction errors are recorded, and Continue For drops the rest of
                            ' this row's steps. The row stays at STEP 3.2 without
                            ' IsDownloadFileComplete, so the next call downloads again.
                            eRscMaster.Add("Failed to extract downloaded POS file.")
                            eRscMaster.Add(ex.Message)
                            Continue For
                        End Try

                        Dim sqlStep3c As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 3 Done', " _
                            & "IsDownloadFileComplete = 'Y', " _
                            & "IsReadyForPOSToUpdate = 'Y', " _
                            & "ProcessLog = 'File extracted.' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Closes step 3 and opens step 4 only after extraction succeeded.
                        Dim oCmdStep3c As New SmartCommand(sqlStep3c)
                        oCmdStep3c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep3c.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep3c As New SmartSQLClientCommand(sqlStep3c)
                        oCmdAsyncSQLSerStep3c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep3c.ExecuteNonQueryCommandAsync(eRscMaster)
                        ' Lets step 4 look for the POS update result in this same pass.
                        iIsReadyForPOSToUpdate = True
                    End If

                End If

                'Step 4 - Get results of POS Update and upload to Parent database
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 4)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 4 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 4 repeats on every call while the fetched row's IsPOSUpdateComplete is not
                ' 'Y'. The result it copies is read from the SmartSQLClient connection, not from
                ' this row.
                Dim iIsPOSUpdateComplete As Boolean = (row("IsPOSUpdateComplete").ToString().Equals("Y"))
                Dim iIsReadyForUploadProductInfoAfter As Boolean = (row("IsReadyForUploadProductInfoAfter").ToString().Equals("Y"))
                If iIsReadyForPOSToUpdate And Not iIsPOSUpdateComplete Then
                    Dim sqlUpdateProcessName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' License details are looked up and written again with the same name rules as
                    ' step 2, so the stored values reflect the license state when this check runs.
                    Dim ProductName As String = Convert.ToString(New SqlClient.SqlCommand(sqlUpdateProcessName, SmartSQLClient.Instance.SmartSQLClientConnection).ExecuteScalar())

                    If ProductName.ToLower.Equals("touchpos") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    ElseIf ProductName.ToLower.Equals("touchfnb") Then
                        SmartLicenseData.FindLicenseInfo("TouchFNB")
                    ElseIf ProductName.ToLower.Equals("touchpos_caring") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    Else
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                        If Not SmartLicenseInfo.Instance.ProductIsActivate Then
                            SmartLicenseData.FindLicenseInfo("TouchFNB")
                        End If
                    End If
                    Dim productActivated As Boolean = SmartLicenseData.Instance.ProductIsActivate
                    Dim ProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim ProductSerialKey As String = "EVALUATION"
                    Dim ProductCoverSerialKey As String = String.Empty
                    If productActivated Then
                        ProductSerialKey = SmartLicenseData.Instance.ProductSerialKey
                        ProductCoverExpiryDate = SmartLicenseData.Instance.CoverExpiryDate
                        ProductCoverSerialKey = SmartLicenseData.Instance.CoverProductSerialKey
                    End If


                    'Update Product License Info
                    Dim sqlUpdateStage As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProductCoverExpiryDate = @ProductCoverExpiryDate#d, " _
                            & "ProductSerialKey = @ProductSerialKey#s, " _
                            & "ProductCoverSerialKey = @ProductCoverSerialKey#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Updates only the three license columns; the stage is written later, and only
                    ' if the result row is found.
                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)


                    'Step 4 Get Result of POS Update Process from temp table
                    ' Create a SqlCommand to execute the query.
                    Dim sqlCheckResult As String = "SELECT IsReadyForPOSToUpdate, POSUpdateStartTime, POSUpdateEndTime, POSUpdateProcessLog, IsPOSUpdateComplete FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    ' Raw SqlCommand on SmartSQLClient.Instance.SmartSQLClientConnection. It reads
                    ' this detail row's POS update times, log and completion flag from the copy
                    ' held on that connection.
                    Dim oCmdCheckProcessResult = New SqlClient.SqlCommand(sqlCheckResult)
                    oCmdCheckProcessResult.CommandType = CommandType.Text
                    oCmdCheckProcessResult.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdCheckProcessResult.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    ' Execute the command and fill the temp table
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(oCmdCheckProcessResult)
                    Dim ds As DataSet = New DataSet
                    ' Fill yields the one detail row, or none when that copy is absent. With no
                    ' row nothing is written, and step 5 keeps the flag value from the fetched
                    ' row.
                    adp.Fill(ds, "AcClientSocketPOSUpdateD")

                    ' Verify there is one record in the temp table containing the update result
                    Dim drResult As DataRow = Nothing
                    If ds.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        'Insert/Update Local AcClientSocketPOSUpdateD
                        drResult = ds.Tables("AcClientSocketPOSUpdateD").Rows(0)

                        'Store the POS Update result
                        Dim sqlStep4Result As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "ProcessStage = 'STEP 4', " _
                                & "POSUpdateStartTime = @POSUpdateStartTime#t, " _
                                & "POSUpdateEndTime = @POSUpdateEndTime#t, " _
                                & "IsPOSUpdateComplete = @IsPOSUpdateComplete#s, " _
                                & "POSUpdateProcessLog = @POSUpdateProcessLog#s, " _
                                & "IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Copies the result fields as read, including times that may still be
                        ' DBNull, and sets the ready flag for step 5 from the completion value.
                        Dim oCmdStep4Result As New SmartCommand(sqlStep4Result)
                        oCmdStep4Result.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep4Result.SetParameter("POSUpdateStartTime", drResult("POSUpdateStartTime"))
                        oCmdStep4Result.SetParameter("POSUpdateEndTime", drResult("POSUpdateEndTime"))
                        oCmdStep4Result.SetParameter("IsPOSUpdateComplete", drResult("IsPOSUpdateComplete").ToString())
                        oCmdStep4Result.SetParameter("POSUpdateProcessLog", drResult("POSUpdateProcessLog").ToString())
                        ' Object.Equals is true only when the stored value is the string 'Y'.
                        ' DBNull or other text gives 'N'. Example: a result of 'N' writes
                        ' IsReadyForUploadProductInfoAfter = 'N', step 5 is skipped, and the check
                        ' repeats on the next call.
                        If drResult("IsPOSUpdateComplete").Equals("Y") Then
                            oCmdStep4Result.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                            iIsReadyForUploadProductInfoAfter = True
                        Else
                            oCmdStep4Result.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                            iIsReadyForUploadProductInfoAfter = False
                        End If
                        oCmdStep4Result.ExecuteNonQueryCommand(eRscMaster)

                        'Update Server AcClientSocketPOSUpdateD
                        Dim sqlStep4 As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "ProcessStage = 'STEP 4', " _
                                & "IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' The SmartSQLClient side receives only the stage and the ready flag; its
                        ' own result columns are left as they were read.
                        Dim oCmdAsyncSQLSerStep4 As New SmartSQLClientCommand(sqlStep4)
                        oCmdAsyncSQLSerStep4.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        If drResult("IsPOSUpdateComplete").Equals("Y") Then
                            oCmdAsyncSQLSerStep4.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                        Else
                            oCmdAsyncSQLSerStep4.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                        End If
                        oCmdAsyncSQLSerStep4.ExecuteNonQueryCommandAsync(eRscMaster)

                    End If

                End If

                'Step 5 - Update product info after POS Update
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 5)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 5 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Flags for step 5 and step 6's ready flag come from the fetched row; step 4 may
                ' already have overridden the ready flag this step checks.
                Dim iIsUploadProductInfoAfterComplete As Boolean = (row("IsUploadProductInfoAfterComplete").ToString().Equals("Y"))
                Dim iIsReadyForDownloadClientSocketFile As Boolean = (row("IsReadyForDownloadClientSocketFile").ToString().Equals("Y"))
                ' Records the version and upgrade date after the update from the first Sysparam
                ' row. It uses the same defaults as step 2 and throws the same way on a DBNull
                ' date.
                If iIsReadyForUploadProductInfoAfter And Not iIsUploadProductInfoAfterComplete Then
                    Dim sql As String = "SELECT * FROM Sysparam"
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sql, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As DataSet = New DataSet
                    adp.Fill(ds, "Sysparam")

                    Dim drPOSVersioning As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        drPOSVersioning = ds.Tables("Sysparam").Rows(0)
                    End If

                    Dim ProductVersionAfter As String = String.Empty
                    Dim ProductUpgradeDateAfter As Date = New Date(1899, 1, 1)
                    If Not IsNothing(drPOSVersioning) Then
                        ProductVersionAfter = drPOSVersioning("ParamValue").ToString()
                        ProductUpgradeDateAfter = Convert.ToDateTime(drPOSVersioning("UpgradeDate"))
                    End If

                    'Set IsUploadProductInfoAfterComplete to Complete
                    Dim sqlUpdateStage As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "IsUploadProductInfoAfterComplete = 'Y', " _
                            & "IsReadyForDownloadClientSocketFile = 'Y', " _
                            & "ProcessStage = 'STEP 5 Done', " _
                            & "ProductVersionAfter = @ProductVersionAfter#s, " _
                            & "ProductUpgradeDateAfter = @ProductUpgradeDateAfter#t " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Closes step 5 and opens step 6, storing the after-values on both channels.
                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ProductVersionAfter", ProductVersionAfter)
                    oCmdUpdateStage.SetParameter("ProductUpgradeDateAfter", ProductUpgradeDateAfter)
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductVersionAfter", ProductVersionAfter)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductUpgradeDateAfter", ProductUpgradeDateAfter)
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Sets both flags, so step 6 can mark the client socket update within this
                    ' pass.
                    iIsUploadProductInfoAfterComplete = True
                    iIsReadyForDownloadClientSocketFile = True
                End If

                'Step 6 - Mark client socket as required to update
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 6)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 6 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Flags for steps 6 to 9 are read here together from the fetched row. Each may be
                ' overridden by a later step in this pass.
                Dim iIsClientSocketRequiredToUpdate As Boolean = (row("IsClientSocketRequiredToUpdate").ToString().Equals("Y"))
                Dim iIsDownloadClientSocketFileComplete As Boolean = (row("IsDownloadClientSocketFileComplete").ToString().Equals("Y"))
                Dim iIsReadyForClientSocketToUpdate As Boolean = (row("IsReadyForClientSocketToUpdate").ToString().Equals("Y"))
                Dim iIsClientSocketUpdateComplete As Boolean = (row("IsClientSocketUpdateComplete").ToString().Equals("Y"))
                Dim iIsUpdateProcessComplete As Boolean = (row("IsUpdateProcessComplete").ToString().Equals("Y"))
                ' Sets IsClientSocketRequiredToUpdate once, and only while the client socket
                ' archive has not been downloaded. Apart from the stage, it writes nothing else.
                If iIsReadyForDownloadClientSocketFile And Not iIsClientSocketRequiredToUpdate And Not iIsDownloadClientSocketFileComplete Then
                    iIsClientSocketRequiredToUpdate = True

                    'Update Server AcClientSocketPOSUpdateD About Latest Client Socket
                    Dim sqlUpdateStep6 As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "IsClientSocketRequiredToUpdate = 'Y', " _
                            & "ProcessStage = 'STEP 6 Done' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    Dim oCmdStep6 As New SmartCommand(sqlUpdateStep6)
                    oCmdStep6.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdStep6.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerStep6 As New SmartSQLClientCommand(sqlUpdateStep6)
                    oCmdAsyncSQLSerStep6.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerStep6.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

                'Step 7 - Download Client Socket FTP
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 7)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 7 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 7 needs three conditions: the required flag from step 6, the ready flag
                ' from step 5, and no completed client socket download.
                If iIsClientSocketRequiredToUpdate And iIsReadyForDownloadClientSocketFile And Not iIsDownloadClientSocketFileComplete Then

                    'Connect to server
                    'Ftp Info ------------------------
                    Dim ftpConnectionInfo As SmartFtpConnectionInfo = New SmartFtpConnectionInfo()

                    ftpConnectionInfo.FtpServerAddress = "ftp.updates.example"
                    ftpConnectionInfo.FtpServerPort = 21
                    ftpConnectionInfo.FtpServerUserName = "<FTP_USER_NAME>"
                    ftpConnectionInfo.FtpServerPassword = "<FTP_PASSWORD>"

                    'Connection -------------------------
                    FtpClient = New Atp.Net.Ftp

                    'set the ftp speed properties
                    '0 means there is no limit
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0

                    'Set to passive mode
                    'Passive mode compatible nat and firewall, while active mode doesn't
                    FtpClient.Passive = True

                    'set connection timeout
                    'when timeount,an exception throw.
                    'setting the timeout to -1 disables the timeout option
                    FtpClient.Timeout = 3 * 60 * 1000

                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600

                    'The text file will be automatically converted by ftp. 
                    'In this case Atp.Net.FtpClient.TransferType will can't effective. 
                    'If you don't feel comfortable with this potential conversion,try using the binary transfer type. 
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    FtpClient.Encoding = System.Text.Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    'Ftp File Logic -------------------------
                    'Connect
                    FtpClient.Connect(ftpConnectionInfo.FtpServerAddress, ftpConnectionInfo.FtpServerPort)

                    'Authenticate
                    FtpClient.Authenticate(ftpConnectionInfo.FtpServerUserName, ftpConnectionInfo.FtpServerPassword)

                    Dim SourcePath As String = String.Empty
                    Dim DestinationPath As String = Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If Not Directory.Exists(DestinationPath) Then
                        Directory.CreateDirectory(DestinationPath)
                    End If

                    Dim this_ftp_real_transfer_total_bytes As Int64 = 0

                    ' The client socket download always uses the row's X64 path, whatever the
                    ' product name.
                    SourcePath = iFtpPath_ClientSocketX64

                    Dim SourceFile As String = Path.GetFileName(SourcePath)
                    Dim DestinationFile As String = Path.Combine(DestinationPath, SourceFile)

                    ' Same sizing as in step 3: the remote length goes to the size label and into
                    ' the field that the Progress handler subtracts from.
                    _remoteFileSize = FtpClient.GetFileLength(SourcePath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))

                    Dim _fileInfo As System.IO.FileInfo = New System.IO.FileInfo(DestinationFile)
                    If _fileInfo.Exists Then
                        _localDownloadedFileSize = _fileInfo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If

                    Dim sql As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 7.1', " _
                            & "DownloadClientSocketFileStartTime = @DownloadClientSocketFileStartTime#t, " _
                            & "DownloadClientSocketFileName = @DownloadClientSocketFileName#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Stage 7.1 stores the start time and local path. Step 8 reads
                    ' DownloadClientSocketFileName back to find the extracted folder, so this path
                    ' must match where extraction happens.
                    Dim oCmdStep7 As New SmartCommand(sql)
                    oCmdStep7.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdStep7.SetParameter("DownloadClientSocketFileStartTime", Now)
                    oCmdStep7.SetParameter("DownloadClientSocketFileName", DestinationFile)
                    oCmdStep7.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsync As New SmartSQLClientCommand(sql)
                    oCmdAsync.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsync.SetParameter("DownloadClientSocketFileStartTime", Now)
                    oCmdAsync.SetParameter("DownloadClientSocketFileName", DestinationFile)
                    oCmdAsync.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Downloading Client Socket file...")
                    System.Windows.Forms.Application.DoEvents()
                    ' Same resume call as in step 3; the status text changes first so the label
                    ' shows which archive is moving.
                    this_ftp_real_transfer_total_bytes = FtpClient.ResumeDownloadFile(SourcePath, DestinationFile)

                    ' Same -1 handling as step 3: the partial file is removed and the row stays at
                    ' STEP 7.1 for the next call.
                    If this_ftp_real_transfer_total_bytes = -1 Then
                        If File.Exists(DestinationFile) Then
                            Try
                                File.Delete(DestinationFile)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf this_ftp_real_transfer_total_bytes <> -1 Then
                        Dim sqlStep7b As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 7.2', " _
                            & "DownloadClientSocketFileEndTime = @DownloadClientSocketFileEndTime#t, " _
                            & "ProcessLog='Extracting file...' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        Dim oCmdStep7b As New SmartCommand(sqlStep7b)
                        oCmdStep7b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep7b.SetParameter("DownloadClientSocketFileEndTime", Now)
                        oCmdStep7b.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep7b As New SmartSQLClientCommand(sqlStep7b)
                        oCmdAsyncSQLSerStep7b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep7b.SetParameter("DownloadClientSocketFileEndTime", Now)
                        oCmdAsyncSQLSerStep7b.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Same three-second block between recording the end time and opening the
                        ' archive.
                        Threading.Thread.Sleep(3000)

                        'Extract
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Extracting Client Socket file...")
                            System.Windows.Forms.Application.DoEvents()

                            ' Extracts next to the archive into a folder named after it without
                            ' extension. Step 8 rebuilds this same folder path from the stored
                            ' file name.
                            Using ZipObj As New ComponentSoft.Compression.Zip(DestinationFile)
                                Dim ExtractOptions As New ComponentSoft.IO.TransferOptions(False, True, True)
                                Dim FolderName As String = System.IO.Path.GetFileNameWithoutExtension(DestinationFile)
                                Dim DestinationFolder As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(DestinationFile), FolderName)
                                ZipObj.ExtractAll(DestinationFolder, ExtractOptions)
                                ZipObj.Close()
                            End Using
                        Catch ex As Exception
                            eRscMaster.Add("Failed to extract downloaded Client Socket file.")
                            eRscMaster.Add(ex.Message)
                            ' Extraction failure leaves STEP 7.2 and skips steps 8 and 9 for this
                            ' row until the next call repeats the download.
                            Continue For
                        End Try

                        Dim sqlStep7c As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 7 Done', " _
                            & "IsDownloadClientSocketFileComplete = 'Y', " _
                            & "IsReadyForClientSocketToUpdate = 'Y', " _
                            & "ProcessLog = 'Client Socket File extracted.' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Closes step 7 and marks the client socket ready for step 8.
                        Dim oCmdStep7c As New SmartCommand(sqlStep7c)
                        oCmdStep7c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep7c.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep7c As New SmartSQLClientCommand(sqlStep7c)
                        oCmdAsyncSQLSerStep7c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep7c.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Lets step 8 run in this pass.
                        iIsReadyForClientSocketToUpdate = True
                    End If

                End If

                'Step 8 - Update client socket
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 8)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 8 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 8 decides whether the client socket needs replacing. It rereads the detail
                ' from the SmartSQLClient connection and acts only when that copy's
                ' IsClientSocketUpdateComplete is not 'Y'.
                If iIsReadyForClientSocketToUpdate And Not iIsClientSocketUpdateComplete Then



                    'Get the Client Socket update info from temp table
                    ' Create a SqlCommand to execute the query.
                    Dim sqlGetClientSocketName As String = "SELECT ClientSocketUpdateStartTime, ClientSocketUpdateStartTime, IsClientSocketUpdateComplete, ClientSocketVersionAfter, IsUpdateProcessComplete, DownloadClientSocketFileName FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    ' Reads the completion flag and DownloadClientSocketFileName for this detail
                    ' from the SmartSQLClient copy, not from the row fetched at the start of the
                    ' pass.
                    Dim oCmdGetClientSocketName = New SqlClient.SqlCommand(sqlGetClientSocketName)
                    oCmdGetClientSocketName.CommandType = CommandType.Text
                    oCmdGetClientSocketName.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdGetClientSocketName.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    ' Execute the command and fill the temp table
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(oCmdGetClientSocketName)
                    Dim ds As DataSet = New DataSet
                    adp.Fill(ds, "AcClientSocketPOSUpdateD")

                    ' Verify there is one record in the temp table containing the update info
                    Dim drAcClientSocketPOSUpdateD As DataRow = Nothing
                    ' With no copy found, nothing happens in step 8 and step 9 then depends only
                    ' on the fetched flags.
                    If ds.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        drAcClientSocketPOSUpdateD = ds.Tables("AcClientSocketPOSUpdateD").Rows(0)
                        If Not drAcClientSocketPOSUpdateD("IsClientSocketUpdateComplete").ToString().Equals("Y") Then


                            Dim ClientSocketVersionAfter As String = String.Empty
                            ClientSocketVersionAfter = iFtpPath_ClientSocketX64
                            ' Parses the version from the X64 FTP path. Segment 3 must contain a
                            ' '-', and segment 4 is taken whole. Example:
                            ' /updates/cs/pkg-1.2/Build 0005/cs.zip splits into '', updates, cs,
                            ' pkg-1.2, Build 0005, cs.zip, giving '1.2 Build 0005'. Fewer segments
                            ' or no '-' throws IndexOutOfRangeException, which ends the row loop.
                            Dim stat_client_socket_update_date As String() = ClientSocketVersionAfter.Split("/"c)
                            Dim stat_client_socket_update_version As String = stat_client_socket_update_date(3).Split("-"c)(1)
                            Dim stat_client_socket_update_build As String = stat_client_socket_update_date(4)
                            Dim stat_client_socket_update_info As String = String.Format("{0} {1}", stat_client_socket_update_version, stat_client_socket_update_build)


                            ' Compares the version literal, which is also recorded as
                            ' ClientSocketVersionBefore, with the parsed text using VB's string
                            ' less-than. The comparison is done character by character as text,
                            ' not numerically. True sends control to the external updater.
                            If "2025.3 Build 0002" < stat_client_socket_update_info Then
                                Dim sqlUpdateStage As String =
                                        "UPDATE AcClientSocketPOSUpdateD SET " _
                                        & "ProcessStage = 'STEP 8.1', " _
                                        & "ClientSocketUpdateStartTime = @ClientSocketUpdateStartTime#t, " _
                                        & "IsClientSocketUpdateComplete = @IsClientSocketUpdateComplete#s " _
                                        & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                                ' Marks STEP 8.1 with a start time and
                                ' IsClientSocketUpdateComplete = 'N'. The flag stays 'N', so a
                                ' later call repeats this comparison.
                                Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                                oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdUpdateStage.SetParameter("ClientSocketUpdateStartTime", Now)
                                oCmdUpdateStage.SetParameter("IsClientSocketUpdateComplete", "N")
                                oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                                Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketUpdateStartTime", Now)
                                ' This SmartSQLClientCommand is run with ExecuteNonQueryCommand,
                                ' not the Async variant used elsewhere, before the updater starts
                                ' and the application is asked to exit.
                                oCmdAsyncSQLSerUpdateStage.SetParameter("IsClientSocketUpdateComplete", "N")
                                oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                                ' The updater is expected at
                                ' SmartUpdateTransfer\SmartUpdateTransfer.exe under the startup
                                ' directory. If Process.Start throws, the message is recorded and
                                ' the application keeps running.
                                Dim ExeUpgradeFilePath As String = Path.Combine(Application.StartupPath, "SmartUpdateTransfer\SmartUpdateTransfer.exe")
                                ' Rebuilds the extraction folder from the stored
                                ' DownloadClientSocketFileName exactly as step 7 did: its
                                ' directory plus the file name without extension.
                                Dim FolderUpgradeFilePath As String = Path.Combine(Path.GetDirectoryName(drAcClientSocketPOSUpdateD("DownloadClientSocketFileName").ToString), Path.GetFileNameWithoutExtension(drAcClientSocketPOSUpdateD("DownloadClientSocketFileName").ToString))
                                ' Builds two quoted arguments, the extracted folder and the
                                ' executable name. Paths with spaces, such as the Offline Updates
                                ' folder, stay single arguments.
                                Dim ParamFolderUpgradeFilePath As String = String.Format("""{0}"" ""{1}""", FolderUpgradeFilePath, "SmartIMSClientSocket.exe")
                                Try
                                    Diagnostics.Process.Start(ExeUpgradeFilePath, ParamFolderUpgradeFilePath)
                                    ' Application.Exit asks the forms to close and then returns.
                                    ' The rest of this pass, including step 9 and any later rows,
                                    ' still runs before the method ends.
                                    Application.Exit()
                                Catch ex As Exception
                                    eRscMaster.Add(ex.Message)
                                End Try
                            Else
                                ' When the parsed version does not sort after the literal, no
                                ' replacement runs. The row is closed as Done, with the literal as
                                ' ClientSocketVersionAfter and both completion flags set.
                                Dim sqlUpdateStage As String =
                                    "UPDATE AcClientSocketPOSUpdateD SET " _
                                    & "ProcessStage = 'Done', " _
                                    & "ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, " _
                                    & "ClientSocketVersionAfter = @ClientSocketVersionAfter#s, " _
                                    & "IsClientSocketUpdateComplete = 'Y', " _
                                    & "IsUpdateProcessComplete = 'Y' " _
                                    & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                                Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                                oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                                oCmdUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                                oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                                Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                                oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                                ' Stops step 9 from writing Done a second time in this pass.
                                iIsClientSocketUpdateComplete = True
                                iIsUpdateProcessComplete = True

                            End If

                        End If
                    End If

                End If

                'Step 9
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 9)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 9 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 9 closes rows whose client socket update is complete but whose process flag
                ' is not. Step 8's Done branch sets both together, so this case comes from flags
                ' on the fetched row.
                If iIsClientSocketUpdateComplete And Not iIsUpdateProcessComplete Then

                    Dim sqlUpdateStage As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "ProcessStage = 'Done', " _
                                & "ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, " _
                                & "ClientSocketVersionAfter = @ClientSocketVersionAfter#s, " _
                                & "IsUpdateProcessComplete = 'Y' " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                    oCmdUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                End If

                ' Shown after every row that reaches the end of the steps, including rows where
                ' some steps found nothing to do.
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Done.")
                System.Windows.Forms.Application.DoEvents()

            Next
        Catch ex As Exception
            ' Only the message is kept. Rows after the failing one wait for the next call, which
            ' resumes from their stored flags.
            eRscMaster.Add(ex.Message)
        End Try

        ' The end entry includes the collected text when there is any. eRscMaster is passed ByRef
        ' to every command call, so its text may also hold messages those calls added.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text),
                                  String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID),
                                  "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End",
                                  String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID),
                                  "", "")
        End If

    End Sub
    ''' <summary>
    ''' The pipeline that SynchronizeData runs. Each row moves through nine ordered steps: copy the
    ''' request, record before-update details, download the product archive, collect the POS result,
    ''' record after-update details, mark the client socket, download its archive, compare versions
    ''' and possibly launch the updater, then close the row. Every step is guarded by a ready flag
    ''' and a done flag, and the row's flags are persisted after each step, so an interrupted call
    ''' resumes at the step that stopped.
    ''' </summary>
    Private Sub SyncPOSUpdate_V2(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Start entry for the run; the end entry below repeats this title so the two can be
        ' paired.
        SmartFileLogger.Instance.WriteToLog("Start",
                                      String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID),
                                      "", "")

        ' Runs before the stored procedure and before any step uses the SmartSQLClient connection.
        SmartUpdaterInfo.CreateClientSocketPOSUpdateToPOSDB()

        ' Fetches the rows for AcClientSocketID into the inherited dtServerData; that table's row
        ' order decides which uninitiated row step 1 keeps.
        Dim oCmd As New SmartCommand("Exec pfSyncAcClientSocketPOSUpdateMSelect @AcClientSocketID#s")
        oCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        dtServerData = oCmd.ExecuteDataTable(eRscMaster)
        Dim iCount As Integer = 0


        ' Master bar range is fixed at 9 steps and restarts for each row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Status:")
        System.Windows.Forms.Application.DoEvents()
        ' Any exception thrown inside the loop, from FTP, SQL, date conversion or path parsing,
        ' stops all remaining rows and is recorded as one message.
        Try
            For Each row As DataRow In dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 1 of 9...")
                System.Windows.Forms.Application.DoEvents()
                iCount += 1

                ' The detail ID keys every statement below. The master ID is known only after step
                ' 1's lookup, so later steps never use it.
                Dim AcClientSocketPOSUpdateDID As String = row("AcClientSocketPOSUpdateDID").ToString()
                Dim AcClientSocketPOSUpdateMID As String = String.Empty
                Dim iFtpPath_TouchPOS As String = row("FTPPathTouchPOS").ToString()
                Dim iFtpPath_TouchFNB As String = row("FTPPathTouchFNB").ToString()
                Dim iFtpPath_ClientSocket As String = row("FTPPathClientSocket").ToString()
                Dim iFtpPath_ClientSocketX64 As String = row("FTPPathClientSocketX64").ToString()

                ' Only a stored 'Y' sets a flag, so NULL or any other value means the step has not
                ' happened.
                Dim iIsUpdateProcessInitiated As Boolean = (row("IsUpdateProcessInitiated").ToString().Equals("Y"))
                Dim iIsReadyForUploadProductInfoBefore As Boolean = (row("IsReadyForUploadProductInfoBefore").ToString().Equals("Y"))

                'Step 1 - Initiate the POS Update Process
                If Not iIsUpdateProcessInitiated Then
                    ' EXISTS with a join on AcClientSocketPOSUpdateMID returns the master that
                    ' owns this detail, at most one row being used.
                    Dim oCmdSelectCheckIsUpdateProcess As New SmartCommand("SELECT a.* FROM AcClientSocketPOSUpdateM a WHERE EXISTS (SELECT 1 FROM AcClientSocketPOSUpdateD x WHERE x.AcClientSocketPOSUpdateMID = a.AcClientSocketPOSUpdateMID AND x.AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s)")
                    oCmdSelectCheckIsUpdateProcess.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    Dim dtSelectCheckIsUpdateProcess As DataTable = oCmdSelectCheckIsUpdateProcess.ExecuteDataTable(eRscMaster)
                    Dim drSelectCheckIsUpdateProcess As DataRow = Nothing
                    If dtSelectCheckIsUpdateProcess.Rows.Count > 0 Then
                        drSelectCheckIsUpdateProcess = dtSelectCheckIsUpdateProcess.Rows(0)
                        AcClientSocketPOSUpdateMID = drSelectCheckIsUpdateProcess("AcClientSocketPOSUpdateMID").ToString()
                    End If
                    ' Keeps only the row at position 1 for a fresh start. Later uninitiated rows
                    ' are written off as Skipped and marked complete, so they never come back from
                    ' the procedure as pending work. Already-initiated rows skip this block
                    ' entirely.
                    If iCount > 1 Then
                        Dim sql As String = "UPDATE AcClientSocketPOSUpdateD SET IsUpdateProcessComplete = 'Y', ProcessStage = 'Skipped', ProcessLog='Skipped due to old request.' WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        Dim oCmdUpdateStage As New SmartCommand(sql)
                        oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                        ' The Skipped state goes to both channels. The SmartSQLClient write uses
                        ' ExecuteNonQueryCommandAsync and is not awaited here.
                        Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sql)
                        oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)
                        ' Moves straight to the next row; none of this row's later steps run.
                        Continue For
                    Else

                        'Copy to local
                        Dim oCmdSelectAcClientSocketPOSUpdateD As New SmartCommand("SELECT * FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                        oCmdSelectAcClientSocketPOSUpdateD.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        ' Full detail row from the SmartCommand channel; it is the source for the
                        ' copy inserted below.
                        Dim dtSelectAcClientSocketPOSUpdateD As DataTable = oCmdSelectAcClientSocketPOSUpdateD.ExecuteDataTable(eRscMaster)
                        Dim drSelectAcClientSocketPOSUpdateD As DataRow = Nothing
                        If dtSelectAcClientSocketPOSUpdateD.Rows.Count > 0 Then
                            drSelectAcClientSocketPOSUpdateD = dtSelectAcClientSocketPOSUpdateD.Rows(0)
                        End If

                        'Delete from server, keep in local db
                        Dim sqlDeleteServer As New StringBuilder
                        sqlDeleteServer.AppendLine("DELETE AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s")
                        sqlDeleteServer.AppendLine("DELETE AcClientSocketPOSUpdateM WHERE AcClientSocketPOSUpdateMID = @AcClientSocketPOSUpdateMID#s")
                        ' Clears any earlier copy of this detail and its master on the
                        ' SmartSQLClient channel before they are inserted again.
                        Dim oCmdAsyncSQLSerDeleteServer As New SmartSQLClientCommand(sqlDeleteServer.ToString)
                        oCmdAsyncSQLSerDeleteServer.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerDeleteServer.SetParameter("AcClientSocketPOSUpdateMID", AcClientSocketPOSUpdateMID)
                        oCmdAsyncSQLSerDeleteServer.ExecuteNonQueryCommandAsync(eRscMaster)

                        'UPDATE OR INSERT ---------------------------------------------
                        'AcClientSocketPOSUpdateM
                        Dim sqlAcClientSocketPOSUpdateM As String = "SELECT * FROM AcClientSocketPOSUpdateM WHERE 1 = 2"
                        ' The empty SELECT loads only the schema, giving the adapter a typed,
                        ' empty table to add the copied master row to.
                        Dim adapterAcClientSocketPOSUpdateM As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sqlAcClientSocketPOSUpdateM, SmartSQLClient.Instance.SmartSQLClientConnection)
                        Dim dsAcClientSocketPOSUpdateM As New DataSet
                        adapterAcClientSocketPOSUpdateM.Fill(dsAcClientSocketPOSUpdateM, "AcClientSocketPOSUpdateM")
                        Dim cmdBuilderAcClientSocketPOSUpdateM As New SqlClient.SqlCommandBuilder(adapterAcClientSocketPOSUpdateM)
                        adapterAcClientSocketPOSUpdateM.InsertCommand = cmdBuilderAcClientSocketPOSUpdateM.GetInsertCommand()
                        adapterAcClientSocketPOSUpdateM.UpdateCommand = cmdBuilderAcClientSocketPOSUpdateM.GetUpdateCommand()
                        Dim rowAcClientSocketPOSUpdateM As DataRow = dsAcClientSocketPOSUpdateM.Tables("AcClientSocketPOSUpdateM").NewRow()
                        SmartLib.DBCopyDataRowToDataRowWithColumnExists(drSelectCheckIsUpdateProcess, rowAcClientSocketPOSUpdateM)
                        dsAcClientSocketPOSUpdateM.Tables("AcClientSocketPOSUpdateM").Rows.Add(rowAcClientSocketPOSUpdateM)
                        ' Inserts the master copy. An exception here reaches the outer Try and
                        ' leaves step 1 unmarked for the next call.
                        adapterAcClientSocketPOSUpdateM.Update(dsAcClientSocketPOSUpdateM, "AcClientSocketPOSUpdateM")

                        'AcClientSocketPOSUpdateD
                        Dim sqlAcClientSocketPOSUpdateD As String = "SELECT * FROM AcClientSocketPOSUpdateD WHERE 1 = 2"
                        Dim adapterAcClientSocketPOSUpdateD As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sqlAcClientSocketPOSUpdateD, SmartSQLClient.Instance.SmartSQLClientConnection)
                        Dim dsAcClientSocketPOSUpdateD As New DataSet
                        adapterAcClientSocketPOSUpdateD.Fill(dsAcClientSocketPOSUpdateD, "AcClientSocketPOSUpdateD")
                        Dim cmdBuilderAcClientSocketPOSUpdateD As New SqlClient.SqlCommandBuilder(adapterAcClientSocketPOSUpdateD)
                        adapterAcClientSocketPOSUpdateD.InsertCommand = cmdBuilderAcClientSocketPOSUpdateD.GetInsertCommand()
                        adapterAcClientSocketPOSUpdateD.UpdateCommand = cmdBuilderAcClientSocketPOSUpdateD.GetUpdateCommand()
                        Dim rowAcClientSocketPOSUpdateD As DataRow = dsAcClientSocketPOSUpdateD.Tables("AcClientSocketPOSUpdateD").NewRow()
                        SmartLib.DBCopyDataRowToDataRowWithColumnExists(drSelectAcClientSocketPOSUpdateD, rowAcClientSocketPOSUpdateD)
                        dsAcClientSocketPOSUpdateD.Tables("AcClientSocketPOSUpdateD").Rows.Add(rowAcClientSocketPOSUpdateD)
                        ' Inserts the detail copy after the master copy, with the flag values the
                        ' detail had before step 1 finished.
                        adapterAcClientSocketPOSUpdateD.Update(dsAcClientSocketPOSUpdateD, "AcClientSocketPOSUpdateD")


                        'Set IsUpdateProcessInitiated to Complete
                        Dim sqlUpdateStage As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "IsUpdateProcessInitiated = 'Y', " _
                                & "IsReadyForUploadProductInfoBefore ='Y', " _
                                & "ProcessStage = 'STEP 1 Done' " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Marks step 1 done and step 2 ready on both channels. The second write
                        ' also brings the freshly inserted copy up to date.
                        Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                        oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                        oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Local flag that lets step 2 proceed without reading the row again.
                        iIsReadyForUploadProductInfoBefore = True

                    End If
                End If

                'Step 2 - Collect product version and update the database as source of info
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 2)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 2 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 2's done flag and step 3's ready flag as stored when the rows were fetched.
                Dim iIsUploadProductInfoBeforeComplete As Boolean = (row("IsUploadProductInfoBeforeComplete").ToString().Equals("Y"))
                Dim iIsReadyForDownloadFile As Boolean = (row("IsReadyForDownloadFile").ToString().Equals("Y"))
                If iIsReadyForUploadProductInfoBefore And Not iIsUploadProductInfoBeforeComplete Then

                    Dim sqlUpdateProcessName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' Command for the product name. It is executed only after the Sysparam read,
                    ' and an empty result leads to the fallback license lookup.
                    Dim oCmdUpdateProcessName As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlUpdateProcessName, SmartSQLClient.Instance.SmartSQLClientConnection)

                    Dim sql As String = "SELECT * FROM Sysparam"
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sql, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As DataSet = New DataSet
                    adp.Fill(ds, "Sysparam")

                    Dim drPOSVersioning As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        drPOSVersioning = ds.Tables("Sysparam").Rows(0)
                    End If

                    ' Convert.ToString turns Nothing or DBNull into an empty string, so the
                    ' ToLower calls below do not fail on a missing name.
                    Dim ProductNameBefore As String = Convert.ToString(oCmdUpdateProcessName.ExecuteScalar())
                    Dim ProductVersionBefore As String = String.Empty
                    Dim ProductUpgradeDateBefore As Date = New Date(1899, 1, 1)
                    Dim ClientSocketVersionBefore As String = String.Empty
                    If Not IsNothing(drPOSVersioning) Then
                        ProductVersionBefore = drPOSVersioning("ParamValue").ToString()
                        ' A DBNull UpgradeDate throws here and stops the whole loop before step 2
                        ' is recorded.
                        ProductUpgradeDateBefore = Convert.ToDateTime(drPOSVersioning("UpgradeDate"))
                        ClientSocketVersionBefore = "2025.3 Build 0002"
                    End If

                    ' License choice follows the product name, and the third recognised name
                    ' shares the first name's license.
                    If ProductNameBefore.ToLower.Equals("touchpos") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    ElseIf ProductNameBefore.ToLower.Equals("touchfnb") Then
                        SmartLicenseData.FindLicenseInfo("TouchFNB")
                    ElseIf ProductNameBefore.ToLower.Equals("touchpos_caring") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    Else
                        ' Fallback: tries the first license, then the second if
                        ' SmartLicenseInfo.Instance reports the first as not activated.
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                        If Not SmartLicenseInfo.Instance.ProductIsActivate Then
                            SmartLicenseData.FindLicenseInfo("TouchFNB")
                        End If
                    End If
                    ' Activation read from SmartLicenseData.Instance decides whether the real keys
                    ' and expiry or the EVALUATION defaults are recorded.
                    Dim productActivated As Boolean = SmartLicenseData.Instance.ProductIsActivate
                    Dim ProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim ProductSerialKey As String = "EVALUATION"
                    Dim ProductCoverSerialKey As String = String.Empty
                    If productActivated Then
                        ProductSerialKey = SmartLicenseData.Instance.ProductSerialKey
                        ProductCoverExpiryDate = SmartLicenseData.Instance.CoverExpiryDate
                        ProductCoverSerialKey = SmartLicenseData.Instance.CoverProductSerialKey
                    End If


                    'Set IsUploadProductInfoBeforeComplete to Complete
                    Dim sqlUpdateStage As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "IsUploadProductInfoBeforeComplete = 'Y', " _
                            & "IsReadyForDownloadFile = 'Y', " _
                            & "ProcessStage = 'STEP 2 Done', " _
                            & "ProductName = @ProductName#s, " _
                            & "ProductVersionBefore = @ProductVersionBefore#s, " _
                            & "ProductUpgradeDateBefore = @ProductUpgradeDateBefore#t, " _
                            & "ClientSocketVersionBefore = @ClientSocketVersionBefore#s, " _
                            & "ProductCoverExpiryDate = @ProductCoverExpiryDate#d, " _
                            & "ProductSerialKey = @ProductSerialKey#s, " _
                            & "ProductCoverSerialKey = @ProductCoverSerialKey#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Records the before-update details and moves the row to step 3 on both
                    ' channels with identical parameters.
                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ProductName", ProductNameBefore)
                    oCmdUpdateStage.SetParameter("ProductVersionBefore", ProductVersionBefore)
                    oCmdUpdateStage.SetParameter("ProductUpgradeDateBefore", ProductUpgradeDateBefore)
                    oCmdUpdateStage.SetParameter("ClientSocketVersionBefore", ClientSocketVersionBefore)
                    oCmdUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductName", ProductNameBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductVersionBefore", ProductVersionBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductUpgradeDateBefore", ProductUpgradeDateBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketVersionBefore", ClientSocketVersionBefore)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Enables the product download in this pass.
                    iIsReadyForDownloadFile = True
                End If

                'Step 3 - Download TouchPOS FTP
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 3)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 3 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 3 reads IsDownloadFileComplete as its done flag; step 4's ready flag is
                ' read alongside it.
                Dim iIsDownloadFile As Boolean = (row("IsDownloadFileComplete").ToString().Equals("Y"))
                Dim iIsReadyForPOSToUpdate As Boolean = (row("IsReadyForPOSToUpdate").ToString().Equals("Y"))
                If iIsReadyForDownloadFile And Not iIsDownloadFile Then

                    'Connect to server
                    'Ftp Info ------------------------
                    Dim ftpConnectionInfo As SmartFtpConnectionInfo = New SmartFtpConnectionInfo()

                    ' Fixed connection settings for this download; each run of the step creates
                    ' and connects a new FTP client.
                    ftpConnectionInfo.FtpServerAddress = "ftp.updates.example"
                    ftpConnectionInfo.FtpServerPort = 21
                    ftpConnectionInfo.FtpServerUserName = "<FTP_USER_NAME>"
                    ftpConnectionInfo.FtpServerPassword = "<FTP_PASSWORD>"

                    'Connection -------------------------
                    FtpClient = New Atp.Net.Ftp

                    'set the ftp speed properties
                    '0 means there is no limit
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0

                    'Set to passive mode
                    'Passive mode compatible nat and firewall, while active mode doesn't
                    FtpClient.Passive = True

                    'set connection timeout
                    'when timeount,an exception throw.
                    'setting the timeout to -1 disables the timeout option
                    FtpClient.Timeout = 3 * 60 * 1000

                    ' Keep-alive is off during transfers, and the timeout set above works out to
                    ' 180,000, three minutes when read as milliseconds.
                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600

                    'The text file will be automatically converted by ftp. 
                    'In this case Atp.Net.FtpClient.TransferType will can't effective. 
                    'If you don't feel comfortable with this potential conversion,try using the binary transfer type. 
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    ' Binary mode, set just above, leaves the archive bytes unchanged for the
                    ' extraction that follows.
                    FtpClient.Encoding = System.Text.Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    'Ftp File Logic -------------------------
                    'Connect
                    FtpClient.Connect(ftpConnectionInfo.FtpServerAddress, ftpConnectionInfo.FtpServerPort)

                    'Authenticate
                    FtpClient.Authenticate(ftpConnectionInfo.FtpServerUserName, ftpConnectionInfo.FtpServerPassword)

                    Dim sqlUpdateProcessName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' Product name again decides the source path, because step 2 may have
                    ' completed on an earlier call.
                    Dim ProductName As String = Convert.ToString(New SqlClient.SqlCommand(sqlUpdateProcessName, SmartSQLClient.Instance.SmartSQLClientConnection).ExecuteScalar())
                    Dim SourcePath As String = String.Empty
                    ' Shared download folder under the startup directory, created when missing.
                    Dim DestinationPath As String = Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If Not Directory.Exists(DestinationPath) Then
                        Directory.CreateDirectory(DestinationPath)
                    End If
                    Dim this_ftp_real_transfer_total_bytes As Int64 = 0
                    ' Upper-case comparison. An unrecognised name leaves SourcePath empty, with no
                    ' fallback path.
                    If ProductName.ToUpper.Equals("TOUCHPOS") Then
                        SourcePath = iFtpPath_TouchPOS
                    ElseIf ProductName.ToUpper.Equals("TOUCHFNB") Then
                        SourcePath = iFtpPath_TouchFNB
                    ElseIf ProductName.ToUpper.Equals("TOUCHPOS_CARING") Then
                        SourcePath = iFtpPath_TouchPOS
                    End If

                    Dim SourceFile As String = Path.GetFileName(SourcePath)
                    ' Destination keeps the remote file name inside the shared folder.
                    Dim DestinationFile As String = Path.Combine(DestinationPath, SourceFile)

                    ' Remote length sets the total used by the size label and the remaining-bytes
                    ' figure.
                    _remoteFileSize = FtpClient.GetFileLength(SourcePath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))

                    ' Measures any file left by an earlier attempt, so received and remaining
                    ' figures count it.
                    Dim _fileInfo As System.IO.FileInfo = New System.IO.FileInfo(DestinationFile)
                    If _fileInfo.Exists Then
                        _localDownloadedFileSize = _fileInfo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If

                    Dim sqlStep3 As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 3.1', " _
                            & "DownloadFileStartTime = @DownloadFileStartTime#t, " _
                            & "DownloadedFileName = @DownloadedFileName#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' STEP 3.1 plus start time and destination path, written before the transfer
                    ' begins.
                    Dim oCmdStep3 As New SmartCommand(sqlStep3)
                    oCmdStep3.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdStep3.SetParameter("DownloadFileStartTime", Now)
                    oCmdStep3.SetParameter("DownloadedFileName", DestinationFile)
                    oCmdStep3.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerStep3 As New SmartSQLClientCommand(sqlStep3)
                    oCmdAsyncSQLSerStep3.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerStep3.SetParameter("DownloadFileStartTime", Now)
                    oCmdAsyncSQLSerStep3.SetParameter("DownloadedFileName", DestinationFile)
                    oCmdAsyncSQLSerStep3.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Downloading POS file...")
                    ' Runs the transfer while FtpClient_Progress updates the per-file controls.
                    ' The result is checked against -1 only.
                    this_ftp_real_transfer_total_bytes = FtpClient.ResumeDownloadFile(SourcePath, DestinationFile)

                    ' On -1 the partial file is deleted and the stage stays at STEP 3.1, so the
                    ' next call starts the download from zero.
                    If this_ftp_real_transfer_total_bytes = -1 Then
                        If File.Exists(DestinationFile) Then
                            Try
                                File.Delete(DestinationFile)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf this_ftp_real_transfer_total_bytes <> -1 Then
                        ' Any result other than -1 records the end time and moves to STEP 3.2
                        ' before extraction.
                        Dim sqlStep3b As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 3.2', " _
                            & "DownloadFileEndTime = @DownloadFileEndTime#t, " _
                            & "ProcessLog='Extracting file...' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        Dim oCmdStep3b As New SmartCommand(sqlStep3b)
                        oCmdStep3b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep3b.SetParameter("DownloadFileEndTime", Now)
                        oCmdStep3b.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep3b As New SmartSQLClientCommand(sqlStep3b)
                        oCmdAsyncSQLSerStep3b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep3b.SetParameter("DownloadFileEndTime", Now)
                        oCmdAsyncSQLSerStep3b.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Three-second pause on this thread before the archive is opened.
                        Threading.Thread.Sleep(3000)

                        'Extract
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Extracting POS file...")
                            System.Windows.Forms.Application.DoEvents()

                            ' Extracts into a folder beside the archive named after it without
                            ' extension.
                            Using ZipObj As New ComponentSoft.Compression.Zip(DestinationFile)
                                Dim ExtractOptions As New ComponentSoft.IO.TransferOptions(False, True, True)
                                Dim FolderName As String = System.IO.Path.GetFileNameWithoutExtension(DestinationFile)
                                Dim DestinationFolder As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(DestinationFile), FolderName)
                                ZipObj.ExtractAll(DestinationFolder, ExtractOptions)
                                ZipObj.Close()
                            End Using
                        Catch ex As Exception
                            ' Extraction failure is recorded and the row's remaining steps are
                            ' skipped, leaving STEP 3.2 for the next call to retry.
                            eRscMaster.Add("Failed to extract downloaded POS file.")
                            eRscMaster.Add(ex.Message)
                            Continue For
                        End Try

                        Dim sqlStep3c As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 3 Done', " _
                            & "IsDownloadFileComplete = 'Y', " _
                            & "IsReadyForPOSToUpdate = 'Y', " _
                            & "ProcessLog = 'File extracted.' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Marks the download complete and the POS update ready on both channels.
                        Dim oCmdStep3c As New SmartCommand(sqlStep3c)
                        oCmdStep3c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep3c.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep3c As New SmartSQLClientCommand(sqlStep3c)
                        oCmdAsyncSQLSerStep3c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep3c.ExecuteNonQueryCommandAsync(eRscMaster)
                        ' Lets step 4 check for the POS result right away.
                        iIsReadyForPOSToUpdate = True
                    End If

                End If

                'Step 4 - Get results of POS Update and upload to Parent database
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 4)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 4 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' IsPOSUpdateComplete and IsReadyForUploadProductInfoAfter from the fetched row;
                ' step 4 may replace the latter.
                Dim iIsPOSUpdateComplete As Boolean = (row("IsPOSUpdateComplete").ToString().Equals("Y"))
                Dim iIsReadyForUploadProductInfoAfter As Boolean = (row("IsReadyForUploadProductInfoAfter").ToString().Equals("Y"))
                If iIsReadyForPOSToUpdate And Not iIsPOSUpdateComplete Then
                    Dim sqlUpdateProcessName As String = "SELECT TOP 1 ProductName FROM AcSmartUpdater ORDER BY ProductVersion DESC"
                    ' Reloads the license by product name with the same rules as step 2, so the
                    ' values written next reflect the current license state.
                    Dim ProductName As String = Convert.ToString(New SqlClient.SqlCommand(sqlUpdateProcessName, SmartSQLClient.Instance.SmartSQLClientConnection).ExecuteScalar())

                    If ProductName.ToLower.Equals("touchpos") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    ElseIf ProductName.ToLower.Equals("touchfnb") Then
                        SmartLicenseData.FindLicenseInfo("TouchFNB")
                    ElseIf ProductName.ToLower.Equals("touchpos_caring") Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    Else
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                        If Not SmartLicenseInfo.Instance.ProductIsActivate Then
                            SmartLicenseData.FindLicenseInfo("TouchFNB")
                        End If
                    End If
                    Dim productActivated As Boolean = SmartLicenseData.Instance.ProductIsActivate
                    Dim ProductCoverExpiryDate As Date = New Date(3000, 1, 1)
                    Dim ProductSerialKey As String = "EVALUATION"
                    Dim ProductCoverSerialKey As String = String.Empty
                    If productActivated Then
                        ProductSerialKey = SmartLicenseData.Instance.ProductSerialKey
                        ProductCoverExpiryDate = SmartLicenseData.Instance.CoverExpiryDate
                        ProductCoverSerialKey = SmartLicenseData.Instance.CoverProductSerialKey
                    End If


                    'Update Product License Info
                    Dim sqlUpdateStage As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProductCoverExpiryDate = @ProductCoverExpiryDate#d, " _
                            & "ProductSerialKey = @ProductSerialKey#s, " _
                            & "ProductCoverSerialKey = @ProductCoverSerialKey#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Rewrites the three license columns on both channels each time step 4 runs.
                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverExpiryDate", ProductCoverExpiryDate)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductSerialKey", ProductSerialKey)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductCoverSerialKey", ProductCoverSerialKey)
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)


                    'Step 4 Get Result of POS Update Process from temp table
                    ' Create a SqlCommand to execute the query.
                    Dim sqlCheckResult As String = "SELECT IsReadyForPOSToUpdate, POSUpdateStartTime, POSUpdateEndTime, POSUpdateProcessLog, IsPOSUpdateComplete FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    ' Reads the POS result columns for this detail from the SmartSQLClient
                    ' connection.
                    Dim oCmdCheckProcessResult = New SqlClient.SqlCommand(sqlCheckResult)
                    oCmdCheckProcessResult.CommandType = CommandType.Text
                    oCmdCheckProcessResult.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdCheckProcessResult.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    ' Execute the command and fill the temp table
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(oCmdCheckProcessResult)
                    Dim ds As DataSet = New DataSet
                    ' At most one row is expected. If none is found, step 4 writes nothing more
                    ' and tries again on the next call.
                    adp.Fill(ds, "AcClientSocketPOSUpdateD")

                    ' Verify there is one record in the temp table containing the update result
                    Dim drResult As DataRow = Nothing
                    If ds.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        'Insert/Update Local AcClientSocketPOSUpdateD
                        drResult = ds.Tables("AcClientSocketPOSUpdateD").Rows(0)

                        'Store the POS Update result
                        Dim sqlStep4Result As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "ProcessStage = 'STEP 4', " _
                                & "POSUpdateStartTime = @POSUpdateStartTime#t, " _
                                & "POSUpdateEndTime = @POSUpdateEndTime#t, " _
                                & "IsPOSUpdateComplete = @IsPOSUpdateComplete#s, " _
                                & "POSUpdateProcessLog = @POSUpdateProcessLog#s, " _
                                & "IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Stores stage 4 and the result fields on the SmartCommand channel exactly
                        ' as they were read.
                        Dim oCmdStep4Result As New SmartCommand(sqlStep4Result)
                        oCmdStep4Result.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep4Result.SetParameter("POSUpdateStartTime", drResult("POSUpdateStartTime"))
                        oCmdStep4Result.SetParameter("POSUpdateEndTime", drResult("POSUpdateEndTime"))
                        oCmdStep4Result.SetParameter("IsPOSUpdateComplete", drResult("IsPOSUpdateComplete").ToString())
                        oCmdStep4Result.SetParameter("POSUpdateProcessLog", drResult("POSUpdateProcessLog").ToString())
                        ' Only the string 'Y' opens step 5. Example: a DBNull or 'N' completion
                        ' writes 'N' and leaves steps 5 onward waiting for a later call.
                        If drResult("IsPOSUpdateComplete").Equals("Y") Then
                            oCmdStep4Result.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                            iIsReadyForUploadProductInfoAfter = True
                        Else
                            oCmdStep4Result.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                            iIsReadyForUploadProductInfoAfter = False
                        End If
                        oCmdStep4Result.ExecuteNonQueryCommand(eRscMaster)

                        'Update Server AcClientSocketPOSUpdateD
                        Dim sqlStep4 As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "ProcessStage = 'STEP 4', " _
                                & "IsReadyForUploadProductInfoAfter = @IsReadyForUploadProductInfoAfter#s " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' The SmartSQLClient side gets only the stage and the ready flag, chosen
                        ' by the same 'Y' test as above.
                        Dim oCmdAsyncSQLSerStep4 As New SmartSQLClientCommand(sqlStep4)
                        oCmdAsyncSQLSerStep4.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        If drResult("IsPOSUpdateComplete").Equals("Y") Then
                            oCmdAsyncSQLSerStep4.SetParameter("IsReadyForUploadProductInfoAfter", "Y")
                        Else
                            oCmdAsyncSQLSerStep4.SetParameter("IsReadyForUploadProductInfoAfter", "N")
                        End If
                        oCmdAsyncSQLSerStep4.ExecuteNonQueryCommandAsync(eRscMaster)

                    End If

                End If

                'Step 5 - Update product info after POS Update
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 5)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 5 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Step 5's done flag and step 6's ready flag as fetched at the start of the pass.
                Dim iIsUploadProductInfoAfterComplete As Boolean = (row("IsUploadProductInfoAfterComplete").ToString().Equals("Y"))
                Dim iIsReadyForDownloadClientSocketFile As Boolean = (row("IsReadyForDownloadClientSocketFile").ToString().Equals("Y"))
                If iIsReadyForUploadProductInfoAfter And Not iIsUploadProductInfoAfterComplete Then
                    Dim sql As String = "SELECT * FROM Sysparam"
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sql, SmartSQLClient.Instance.SmartSQLClientConnection)
                    Dim ds As DataSet = New DataSet
                    adp.Fill(ds, "Sysparam")

                    Dim drPOSVersioning As DataRow = Nothing
                    If ds.Tables("Sysparam").Rows.Count > 0 Then
                        drPOSVersioning = ds.Tables("Sysparam").Rows(0)
                    End If

                    Dim ProductVersionAfter As String = String.Empty
                    Dim ProductUpgradeDateAfter As Date = New Date(1899, 1, 1)
                    If Not IsNothing(drPOSVersioning) Then
                        ' The after-update version and upgrade date come from the first Sysparam
                        ' row, as in step 2.
                        ProductVersionAfter = drPOSVersioning("ParamValue").ToString()
                        ProductUpgradeDateAfter = Convert.ToDateTime(drPOSVersioning("UpgradeDate"))
                    End If

                    'Set IsUploadProductInfoAfterComplete to Complete
                    Dim sqlUpdateStage As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "IsUploadProductInfoAfterComplete = 'Y', " _
                            & "IsReadyForDownloadClientSocketFile = 'Y', " _
                            & "ProcessStage = 'STEP 5 Done', " _
                            & "ProductVersionAfter = @ProductVersionAfter#s, " _
                            & "ProductUpgradeDateAfter = @ProductUpgradeDateAfter#t " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' Closes step 5 and opens step 6 on both channels.
                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ProductVersionAfter", ProductVersionAfter)
                    oCmdUpdateStage.SetParameter("ProductUpgradeDateAfter", ProductUpgradeDateAfter)
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductVersionAfter", ProductVersionAfter)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ProductUpgradeDateAfter", ProductUpgradeDateAfter)
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                    ' Both local flags move forward so step 6 runs in this pass.
                    iIsUploadProductInfoAfterComplete = True
                    iIsReadyForDownloadClientSocketFile = True
                End If

                'Step 6 - Mark client socket as required to update
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 6)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 6 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Flags for steps 6 to 9 as fetched; later steps in this pass replace some of
                ' them.
                Dim iIsClientSocketRequiredToUpdate As Boolean = (row("IsClientSocketRequiredToUpdate").ToString().Equals("Y"))
                Dim iIsDownloadClientSocketFileComplete As Boolean = (row("IsDownloadClientSocketFileComplete").ToString().Equals("Y"))
                Dim iIsReadyForClientSocketToUpdate As Boolean = (row("IsReadyForClientSocketToUpdate").ToString().Equals("Y"))
                Dim iIsClientSocketUpdateComplete As Boolean = (row("IsClientSocketUpdateComplete").ToString().Equals("Y"))
                Dim iIsUpdateProcessComplete As Boolean = (row("IsUpdateProcessComplete").ToString().Equals("Y"))
                ' Marks the client socket as required only once, and only before its archive has
                ' been downloaded.
                If iIsReadyForDownloadClientSocketFile And Not iIsClientSocketRequiredToUpdate And Not iIsDownloadClientSocketFileComplete Then
                    iIsClientSocketRequiredToUpdate = True

                    'Update Server AcClientSocketPOSUpdateD About Latest Client Socket
                    Dim sqlUpdateStep6 As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "IsClientSocketRequiredToUpdate = 'Y', " _
                            & "ProcessStage = 'STEP 6 Done' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    Dim oCmdStep6 As New SmartCommand(sqlUpdateStep6)
                    oCmdStep6.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdStep6.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerStep6 As New SmartSQLClientCommand(sqlUpdateStep6)
                    oCmdAsyncSQLSerStep6.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerStep6.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

                'Step 7 - Download Client Socket FTP
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 7)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 7 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Needs the required flag, the ready flag and no finished client socket download.
                If iIsClientSocketRequiredToUpdate And iIsReadyForDownloadClientSocketFile And Not iIsDownloadClientSocketFileComplete Then

                    'Connect to server
                    'Ftp Info ------------------------
                    Dim ftpConnectionInfo As SmartFtpConnectionInfo = New SmartFtpConnectionInfo()

                    ftpConnectionInfo.FtpServerAddress = "ftp.updates.example"
                    ftpConnectionInfo.FtpServerPort = 21
                    ftpConnectionInfo.FtpServerUserName = "<FTP_USER_NAME>"
                    ftpConnectionInfo.FtpServerPassword = "<FTP_PASSWORD>"

                    'Connection -------------------------
                    FtpClient = New Atp.Net.Ftp

                    'set the ftp speed properties
                    '0 means there is no limit
                    FtpClient.MaxDownloadSpeed = 0
                    FtpClient.MaxUploadSpeed = 0

                    'Set to passive mode
                    'Passive mode compatible nat and firewall, while active mode doesn't
                    FtpClient.Passive = True

                    'set connection timeout
                    'when timeount,an exception throw.
                    'setting the timeout to -1 disables the timeout option
                    FtpClient.Timeout = 3 * 60 * 1000

                    FtpClient.KeepAliveDuringTransfer = False
                    FtpClient.KeepAliveInterval = 600

                    'The text file will be automatically converted by ftp. 
                    'In this case Atp.Net.FtpClient.TransferType will can't effective. 
                    'If you don't feel comfortable with this potential conversion,try using the binary transfer type. 
                    FtpClient.TransferType = Atp.IO.FileTransferType.Binary
                    FtpClient.Encoding = System.Text.Encoding.UTF8
                    FtpClient.UseUtf8 = True

                    'Ftp File Logic -------------------------
                    'Connect
                    FtpClient.Connect(ftpConnectionInfo.FtpServerAddress, ftpConnectionInfo.FtpServerPort)

                    'Authenticate
                    FtpClient.Authenticate(ftpConnectionInfo.FtpServerUserName, ftpConnectionInfo.FtpServerPassword)

                    Dim SourcePath As String = String.Empty
                    Dim DestinationPath As String = Path.Combine(Application.StartupPath, "Offline Updates\Upgrade")
                    If Not Directory.Exists(DestinationPath) Then
                        Directory.CreateDirectory(DestinationPath)
                    End If

                    Dim this_ftp_real_transfer_total_bytes As Int64 = 0

                    ' Always the X64 client socket path from the row, independent of the product
                    ' name.
                    SourcePath = iFtpPath_ClientSocketX64

                    Dim SourceFile As String = Path.GetFileName(SourcePath)
                    Dim DestinationFile As String = Path.Combine(DestinationPath, SourceFile)

                    ' Remote size for the labels and the Progress handler's remaining-bytes
                    ' calculation.
                    _remoteFileSize = FtpClient.GetFileLength(SourcePath)
                    InvokeIfRequired_lblProgressStatus(lblFileSizeValue_Reference, ConvertSize(_remoteFileSize))

                    Dim _fileInfo As System.IO.FileInfo = New System.IO.FileInfo(DestinationFile)
                    If _fileInfo.Exists Then
                        _localDownloadedFileSize = _fileInfo.Length
                    Else
                        _localDownloadedFileSize = 0
                    End If

                    Dim sql As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 7.1', " _
                            & "DownloadClientSocketFileStartTime = @DownloadClientSocketFileStartTime#t, " _
                            & "DownloadClientSocketFileName = @DownloadClientSocketFileName#s " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    ' STEP 7.1 stores the start time and the archive path. Step 8 derives the
                    ' extracted folder from this stored path.
                    Dim oCmdStep7 As New SmartCommand(sql)
                    oCmdStep7.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdStep7.SetParameter("DownloadClientSocketFileStartTime", Now)
                    oCmdStep7.SetParameter("DownloadClientSocketFileName", DestinationFile)
                    oCmdStep7.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsync As New SmartSQLClientCommand(sql)
                    oCmdAsync.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsync.SetParameter("DownloadClientSocketFileStartTime", Now)
                    oCmdAsync.SetParameter("DownloadClientSocketFileName", DestinationFile)
                    oCmdAsync.ExecuteNonQueryCommandAsync(eRscMaster)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Downloading Client Socket file...")
                    System.Windows.Forms.Application.DoEvents()
                    ' Transfers the client socket archive; -1 is the only value treated as
                    ' failure.
                    this_ftp_real_transfer_total_bytes = FtpClient.ResumeDownloadFile(SourcePath, DestinationFile)

                    ' On -1 the partial file is removed and the row stays at STEP 7.1.
                    If this_ftp_real_transfer_total_bytes = -1 Then
                        If File.Exists(DestinationFile) Then
                            Try
                                File.Delete(DestinationFile)
                            Catch ex As Exception
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    ElseIf this_ftp_real_transfer_total_bytes <> -1 Then
                        Dim sqlStep7b As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 7.2', " _
                            & "DownloadClientSocketFileEndTime = @DownloadClientSocketFileEndTime#t, " _
                            & "ProcessLog='Extracting file...' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        Dim oCmdStep7b As New SmartCommand(sqlStep7b)
                        oCmdStep7b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep7b.SetParameter("DownloadClientSocketFileEndTime", Now)
                        oCmdStep7b.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep7b As New SmartSQLClientCommand(sqlStep7b)
                        oCmdAsyncSQLSerStep7b.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep7b.SetParameter("DownloadClientSocketFileEndTime", Now)
                        oCmdAsyncSQLSerStep7b.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' Three-second pause before extracting the client socket archive.
                        Threading.Thread.Sleep(3000)

                        'Extract
                        Try
                            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Extracting Client Socket file...")
                            System.Windows.Forms.Application.DoEvents()

                            ' Extracts beside the archive into a folder named after it without
                            ' extension, the folder the updater is later pointed at.
                            Using ZipObj As New ComponentSoft.Compression.Zip(DestinationFile)
                                Dim ExtractOptions As New ComponentSoft.IO.TransferOptions(False, True, True)
                                Dim FolderName As String = System.IO.Path.GetFileNameWithoutExtension(DestinationFile)
                                Dim DestinationFolder As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(DestinationFile), FolderName)
                                ZipObj.ExtractAll(DestinationFolder, ExtractOptions)
                                ZipObj.Close()
                            End Using
                        Catch ex As Exception
                            eRscMaster.Add("Failed to extract downloaded Client Socket file.")
                            eRscMaster.Add(ex.Message)
                            ' Extraction failure is recorded, and steps 8 and 9 are skipped for
                            ' this row until the next call.
                            Continue For
                        End Try

                        Dim sqlStep7c As String =
                            "UPDATE AcClientSocketPOSUpdateD SET " _
                            & "ProcessStage = 'STEP 7 Done', " _
                            & "IsDownloadClientSocketFileComplete = 'Y', " _
                            & "IsReadyForClientSocketToUpdate = 'Y', " _
                            & "ProcessLog = 'Client Socket File extracted.' " _
                            & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                        ' Marks the client socket archive downloaded and ready for the version
                        ' check.
                        Dim oCmdStep7c As New SmartCommand(sqlStep7c)
                        oCmdStep7c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdStep7c.ExecuteNonQueryCommand(eRscMaster)

                        Dim oCmdAsyncSQLSerStep7c As New SmartSQLClientCommand(sqlStep7c)
                        oCmdAsyncSQLSerStep7c.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                        oCmdAsyncSQLSerStep7c.ExecuteNonQueryCommandAsync(eRscMaster)

                        iIsReadyForClientSocketToUpdate = True
                    End If

                End If

                'Step 8 - Update client socket
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 8)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 8 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Runs when the client socket archive is ready and the fetched row does not show
                ' the client socket update as complete.
                If iIsReadyForClientSocketToUpdate And Not iIsClientSocketUpdateComplete Then



                    'Get the Client Socket update info from temp table
                    ' Create a SqlCommand to execute the query.
                    Dim sqlGetClientSocketName As String = "SELECT ClientSocketUpdateStartTime, ClientSocketUpdateStartTime, IsClientSocketUpdateComplete, ClientSocketVersionAfter, IsUpdateProcessComplete, DownloadClientSocketFileName FROM AcClientSocketPOSUpdateD WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID"
                    ' Rereads this detail from the SmartSQLClient connection for its completion
                    ' flag and stored archive path.
                    Dim oCmdGetClientSocketName = New SqlClient.SqlCommand(sqlGetClientSocketName)
                    oCmdGetClientSocketName.CommandType = CommandType.Text
                    oCmdGetClientSocketName.Parameters.AddWithValue("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdGetClientSocketName.Connection = SmartSQLClient.Instance.SmartSQLClientConnection

                    ' Execute the command and fill the temp table
                    Dim adp As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(oCmdGetClientSocketName)
                    Dim ds As DataSet = New DataSet
                    adp.Fill(ds, "AcClientSocketPOSUpdateD")

                    ' Verify there is one record in the temp table containing the update info
                    Dim drAcClientSocketPOSUpdateD As DataRow = Nothing
                    ' Without that row, step 8 does nothing; with it, an already completed copy
                    ' also skips the comparison.
                    If ds.Tables("AcClientSocketPOSUpdateD").Rows.Count > 0 Then
                        drAcClientSocketPOSUpdateD = ds.Tables("AcClientSocketPOSUpdateD").Rows(0)
                        If Not drAcClientSocketPOSUpdateD("IsClientSocketUpdateComplete").ToString().Equals("Y") Then


                            Dim ClientSocketVersionAfter As String = String.Empty
                            ClientSocketVersionAfter = iFtpPath_ClientSocketX64
                            ' Splits the X64 path on '/'. Example: /updates/cs/pkg-1.2/Build
                            ' 0005/cs.zip gives version '1.2' from the part after '-' in segment 3
                            ' and 'Build 0005' as segment 4.
                            Dim stat_client_socket_update_date As String() = ClientSocketVersionAfter.Split("/"c)
                            ' Throws IndexOutOfRangeException when segment 3 has no '-' or the
                            ' path has fewer than five segments. The outer Try then ends the loop.
                            Dim stat_client_socket_update_version As String = stat_client_socket_update_date(3).Split("-"c)(1)
                            Dim stat_client_socket_update_build As String = stat_client_socket_update_date(4)
                            Dim stat_client_socket_update_info As String = String.Format("{0} {1}", stat_client_socket_update_version, stat_client_socket_update_build)


                            ' Text comparison of the version literal against '<version> <build>'
                            ' from the path. True means the path names a client socket that sorts
                            ' after the literal, and the updater is launched.
                            If "2025.3 Build 0002" < stat_client_socket_update_info Then
                                Dim sqlUpdateStage As String =
                                        "UPDATE AcClientSocketPOSUpdateD SET " _
                                        & "ProcessStage = 'STEP 8.1', " _
                                        & "ClientSocketUpdateStartTime = @ClientSocketUpdateStartTime#t, " _
                                        & "IsClientSocketUpdateComplete = @IsClientSocketUpdateComplete#s " _
                                        & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                                ' Records STEP 8.1 and a start time with the completion flag left
                                ' 'N', so each later call repeats this check.
                                Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                                oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdUpdateStage.SetParameter("ClientSocketUpdateStartTime", Now)
                                oCmdUpdateStage.SetParameter("IsClientSocketUpdateComplete", "N")
                                oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                                Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketUpdateStartTime", Now)
                                ' This write uses ExecuteNonQueryCommand rather than the Async
                                ' form, ahead of starting the updater.
                                oCmdAsyncSQLSerUpdateStage.SetParameter("IsClientSocketUpdateComplete", "N")
                                oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                                ' Updater path under the startup directory. If Process.Start
                                ' fails, the error is recorded and the application does not exit.
                                Dim ExeUpgradeFilePath As String = Path.Combine(Application.StartupPath, "SmartUpdateTransfer\SmartUpdateTransfer.exe")
                                ' Extracted folder rebuilt from the stored archive path: its
                                ' directory plus its name without extension.
                                Dim FolderUpgradeFilePath As String = Path.Combine(Path.GetDirectoryName(drAcClientSocketPOSUpdateD("DownloadClientSocketFileName").ToString), Path.GetFileNameWithoutExtension(drAcClientSocketPOSUpdateD("DownloadClientSocketFileName").ToString))
                                ' Two quoted arguments, the extracted folder and the executable
                                ' file name, so spaces in the path do not split them.
                                Dim ParamFolderUpgradeFilePath As String = String.Format("""{0}"" ""{1}""", FolderUpgradeFilePath, "SmartIMSClientSocket.exe")
                                Try
                                    Diagnostics.Process.Start(ExeUpgradeFilePath, ParamFolderUpgradeFilePath)
                                    ' Application.Exit returns after asking the forms to close.
                                    ' This method continues through step 9 and any remaining rows.
                                    Application.Exit()
                                Catch ex As Exception
                                    eRscMaster.Add(ex.Message)
                                End Try
                            Else
                                ' No newer client socket found: closes the row as Done with the
                                ' literal as the after-version and both completion flags set.
                                Dim sqlUpdateStage As String =
                                    "UPDATE AcClientSocketPOSUpdateD SET " _
                                    & "ProcessStage = 'Done', " _
                                    & "ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, " _
                                    & "ClientSocketVersionAfter = @ClientSocketVersionAfter#s, " _
                                    & "IsClientSocketUpdateComplete = 'Y', " _
                                    & "IsUpdateProcessComplete = 'Y' " _
                                    & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                                Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                                oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                                oCmdUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                                oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                                Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                                oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                                oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                                ' Keeps step 9 from writing the same Done state again in this
                                ' pass.
                                iIsClientSocketUpdateComplete = True
                                iIsUpdateProcessComplete = True

                            End If

                        End If
                    End If

                End If

                'Step 9
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 9)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 9)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Step 9 of 9...")
                System.Windows.Forms.Application.DoEvents()
                ' Closes rows that show the client socket update complete and the process
                ' incomplete. With step 8's Done branch setting both together, this case comes
                ' from flags stored on the fetched row.
                If iIsClientSocketUpdateComplete And Not iIsUpdateProcessComplete Then

                    Dim sqlUpdateStage As String =
                                "UPDATE AcClientSocketPOSUpdateD SET " _
                                & "ProcessStage = 'Done', " _
                                & "ClientSocketUpdateEndTime = @ClientSocketUpdateEndTime#t, " _
                                & "ClientSocketVersionAfter = @ClientSocketVersionAfter#s, " _
                                & "IsUpdateProcessComplete = 'Y' " _
                                & "WHERE AcClientSocketPOSUpdateDID = @AcClientSocketPOSUpdateDID#s"

                    Dim oCmdUpdateStage As New SmartCommand(sqlUpdateStage)
                    oCmdUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                    oCmdUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                    oCmdUpdateStage.ExecuteNonQueryCommand(eRscMaster)

                    Dim oCmdAsyncSQLSerUpdateStage As New SmartSQLClientCommand(sqlUpdateStage)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("AcClientSocketPOSUpdateDID", AcClientSocketPOSUpdateDID)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketUpdateEndTime", Now)
                    oCmdAsyncSQLSerUpdateStage.SetParameter("ClientSocketVersionAfter", "2025.3 Build 0002")
                    oCmdAsyncSQLSerUpdateStage.ExecuteNonQueryCommandAsync(eRscMaster)

                End If

                ' Marks the end of this row's pass, whether or not any step did work.
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Done.")
                System.Windows.Forms.Application.DoEvents()

            Next
        Catch ex As Exception
            ' One exception ends the loop, and its message is added to the caller's list.
            eRscMaster.Add(ex.Message)
        End Try

        ' Writes the end entry with every collected message when the list is not empty, otherwise
        ' a plain End.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text),
                                  String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID),
                                  "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End",
                                  String.Format("{0} ({1})", "POS Update Download", SyncProcessBatchID),
                                  "", "")
        End If
    End Sub

    ''' <summary>
    ''' Last remote length read by a download step, or 0 when none has run on this instance.
    ''' </summary>
    Public ReadOnly Property RemoteFileSize() As Int64
        Get
            Return _remoteFileSize
        End Get
    End Property

    ''' <summary>
    ''' Units for ConvertBytes. Each member's value is the power of 1024 it stands for: B is octal
    ''' 0, KB is 1, MB is 2, up to YI at 8.
    ''' </summary>
    Public Enum convTo As Integer
        B = &O0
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
    ''' Divides by 1024 raised to the unit's value. Example: 3,145,728 bytes with convTo.MB gives
    ''' 3,145,728 / 1024² = 3. A value that is not a defined member returns -1.
    ''' </summary>
    Public Function ConvertBytes(bytes As Long, convertTo As convTo) As Double
        If [Enum].IsDefined(GetType(convTo), convertTo) Then
            ConvertBytes = bytes / Math.Pow(1024, convertTo)
        Else
            ConvertBytes = -1
        End If
    End Function

    ''' <summary>
    ''' Chooses a unit by range and returns 'value unit (bytes)'. Under 1024 bytes the value is the
    ''' whole byte count. The KB range rounds to a whole number, and the MB, GB and TB ranges round
    ''' to one decimal. Sizes of one PB and above give the error message. Math.Round uses banker's
    ''' rounding, so 1,536 bytes (1.5 KB) becomes '2 KB (1,536 bytes)'.
    ''' </summary>
    Public Function ConvertSize(fileSize As Long) As String
        'Setup the constants for bytes/kb/mb/gb/tb/pb
        Const KB As Long = 1024
        Const MB As Long = KB * KB
        Const GB As Long = MB * KB
        Const TB As Long = GB * KB
        Const PB As Long = TB * KB

        'The divided value
        Dim divValue As Double

        'Length value
        Dim lenValue As String

        'The formatted Output
        Dim outPut As String

        'Errorcheck
        Dim errmsg As String = "File Size Error. Please Retry."

        'Empty the Output if had values
        outPut = ""
        ' Trailing '0' and '.' characters are trimmed from the Standard-formatted byte count.
        ' Example: '1,536.00' becomes '1,536'.
        Dim formatChar() As Char = New Char() {"0"c, "."c}
        'Select case the file size


        If fileSize < KB Then
            'Setup the conversion as 'bytes'
            divValue = ConvertBytes(fileSize, convTo.B)
            ' ConvertBytes returns -1 for an undefined unit, and in this first branch also when
            ' fileSize is exactly -1. Other negative sizes, such as a remaining count below zero,
            ' are formatted as bytes.
            If divValue = -1 Then
                'Oops
                outPut = errmsg
            Else
                'Format the output
                lenValue = Format$(fileSize, "Standard").TrimEnd(formatChar)
                ' Unit B divides by 1024⁰ = 1, so the rounded value equals the byte count.
                outPut = String.Format("{0} bytes ({1} bytes)", Math.Round(divValue), lenValue)
            End If
        ElseIf fileSize >= KB And fileSize < MB Then
            'Setup the conversion as 'kilobytes'
            divValue = ConvertBytes(fileSize, convTo.KB)
            If divValue = -1 Then
                'Oops
                outPut = errmsg
            Else
                'Format the output
                lenValue = Format$(fileSize, "Standard").TrimEnd(formatChar)
                outPut = String.Format("{0} KB ({1} bytes)", Math.Round(divValue), lenValue)
            End If
        ElseIf fileSize >= MB And fileSize < GB Then
            'Setup the conversion as 'megabytes'
            divValue = ConvertBytes(fileSize, convTo.MB)
            If divValue = -1 Then
                'Oops
                outPut = errmsg
            Else
                'Format the output
                lenValue = Format$(fileSize, "Standard").TrimEnd(formatChar)
                ' One decimal place for megabytes. Example: 5,767,168 bytes is exactly 5.5 ×
                ' 1,048,576 and shows as '5.5 MB (5,767,168 bytes)'.
                outPut = String.Format("{0} MB ({1} bytes)", Math.Round(divValue, 1), lenValue)
            End If
        ElseIf fileSize >= GB And fileSize < TB Then
            'Setup the conversion as 'gigabytes'
            divValue = ConvertBytes(fileSize, convTo.GB)
            If divValue = -1 Then
                'Oops
                outPut = errmsg
            Else
                'Format the output
                lenValue = Format$(fileSize, "Standard").TrimEnd(formatChar)
                outPut = String.Format("{0} GB ({1} bytes)", Math.Round(divValue, 1), lenValue)
            End If
        ElseIf fileSize >= TB And fileSize < PB Then
            'Setup the conversion as 'terabytes'
            divValue = ConvertBytes(fileSize, convTo.TB)
            If divValue = -1 Then
                'Oops
                outPut = errmsg
            Else
                'Format the output
                lenValue = Format$(fileSize, "Standard").TrimEnd(formatChar)
                outPut = String.Format("{0} TB ({1} bytes)", Math.Round(divValue, 1), lenValue)
            End If
        Else
            ' Reached for sizes of one PB (1024⁵ bytes) and above, since no branch covers them.
            outPut = "File Size Error. Please Retry."
        End If

        'Return the value
        ConvertSize = outPut
    End Function

    ''' <summary>
    ''' Runs on each Atp.Net.Ftp progress event of the current download. It updates the per-file
    ''' controls kept by SynchronizeData. Example: remote 10,485,760, local 4,194,304, transferred
    ''' 2,097,152 shows 6 MB received and 4 MB remaining.
    ''' </summary>
    Private Sub FtpClient_Progress(sender As Object, e As FileSystemProgressEventArgs) Handles FtpClient.Progress
        Try
            ' Maximum 100 matches the event's Percentage value, which becomes the bar position.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarFileDownloadProgress_Reference, 100)
            InvokeIfRequired_pbarMaster_SetPosition(pbarFileDownloadProgress_Reference, e.Percentage)
            ' Received count includes the bytes already on disk before this transfer, because the
            ' download resumes after them.
            InvokeIfRequired_lblProgressStatus(lblFileReceivedValue_Reference, ConvertSize(e.BytesTransferred + _localDownloadedFileSize))
            InvokeIfRequired_lblProgressStatus(lblFileDownloadSpeedValue_Reference, ConvertSize(e.BytesPerSecond))
            InvokeIfRequired_lblProgressStatus(lblFileEstimatedTimeValue_Reference, e.RemainingTime.ToString)
            ' Remaining bytes subtract both the transferred count and the pre-existing local
            ' length from the remote size read before the transfer.
            InvokeIfRequired_lblProgressStatus(lblFileRemainingValue_Reference, ConvertSize(_remoteFileSize - e.BytesTransferred - _localDownloadedFileSize))
            ' Lets the form repaint the updated labels during the transfer. Any exception in this
            ' handler is caught and ignored, so a display error does not interrupt the download.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            'Nothing Here
        End Try
    End Sub
End Class
