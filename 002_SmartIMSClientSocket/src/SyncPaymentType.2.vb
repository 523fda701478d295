Imports DevExpress.XtraEditors
Imports System.Text

''' <summary>
''' Downloads payment types and several providers' settings for this POS location into the local
''' database. It inserts or updates rows and deletes those the server no longer has. Errors are
''' added to the caller's list.
''' </summary>
Public Class SyncPaymentType
    Inherits SmartSync

    ''' <summary>
    ''' Only records DownloadAll in the inherited IsFreshDownloadAll property. No data moves until
    ''' the caller runs SynchronizeData.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)

        Me.IsFreshDownloadAll = DownloadAll

    End Sub

    ''' <summary>
    ''' eRscMaster is ByRef because the method both reassigns it and adds to it, and the caller
    ''' reads the final list. Each phase resets pbarMaster to its own row count.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' Writes the "Start" entry under the same "Payment Type Download (batch id)" heading that
        ' the three helpers use for their "End" entries, so one run's entries can be matched by
        ' SyncProcessBatchID. The nested interpolation only yields that fixed text.
        SmartFileLogger.Instance().WriteToLog("Start", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")

        Dim oSmartCmd As SmartCommand

        ' In this class, reads of a table go through SmartCommand, while writes to the same table
        ' names, such as AcCustomerPaymentCodeAs, go through SmartSQLClientCommand or
        ' SmartSQLClient. The two therefore reach different databases. This first read runs
        ' pfSyncAcPaymentSelect for this counter's location.
        oSmartCmd = New SmartCommand("Exec pfSyncAcPaymentSelect @AcLocationID#s")
        oSmartCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)
        ' The result is kept in dtServerData, a member this class uses without declaring. It feeds
        ' the upsert loop and later serves as the reference list for the delete pass. Read errors
        ' are collected through the eRscMaster argument.
        dtServerData = oSmartCmd.ExecuteDataTable(eRscMaster)

        ' Each phase restarts the bar at zero and uses its own row count as the maximum. With zero
        ' rows the loop below never runs and the bar stays empty.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        ' Each server row becomes one call of pfSyncAcPaymentAddNewUpdateExists, so 40 payment
        ' types mean 40 separate local round trips, each waited on in turn.
        For Each drServer As DataRow In dtServerData.Rows

            ' The next position is read straight from the control's Position and then set through
            ' the InvokeIfRequired helper.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the form repaint between rows. It also lets other UI events run while
            ' the sync is in progress.
            Application.DoEvents()

            ' The command is built with no connection or transaction. It is handed whole to
            ' SmartSQLClient.ExecuteNonQueryAsync below, and Using disposes it once that call has
            ' returned.
            Dim sqlCmd As New SqlClient.SqlCommand
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = "pfSyncAcPaymentAddNewUpdateExists"

            Using cmd As SqlClient.SqlCommand = sqlCmd

                ' Each value is read by column name from the server row. The names must match what
                ' pfSyncAcPaymentSelect returns: a missing column makes the DataRow indexer throw
                ' ArgumentException, and nothing in this method catches it.
                cmd.Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = drServer("AcPaymentCode")
                cmd.Parameters.Add("@AcPaymentDesc", SqlDbType.NVarChar).Value = drServer("AcPaymentDesc")
                cmd.Parameters.Add("@PaymentType", SqlDbType.NVarChar).Value = drServer("PaymentType")
                cmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = drServer("DisplaySeq")
                cmd.Parameters.Add("@DisplayButtonBgColor", SqlDbType.BigInt).Value = drServer("DisplayButtonBgColor")
                cmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = drServer("Active")
                cmd.Parameters.Add("@IsSystem", SqlDbType.NVarChar).Value = drServer("IsSystem")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drServer("CreateBy")
                ' Both dates go in as the row's raw objects, so a null date reaches the procedure
                ' as DBNull. The helpers further down instead pass dates through
                ' Convert.ToDateTime, which throws on DBNull.
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServer("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drServer("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServer("EditDate")
                cmd.Parameters.Add("@PaymentValue", SqlDbType.Decimal).Value = drServer("PaymentValue")
                cmd.Parameters.Add("@Visible", SqlDbType.NVarChar).Value = drServer("Visible")
                cmd.Parameters.Add("@IsForceBankName", SqlDbType.NVarChar).Value = drServer("IsForceBankName")
                cmd.Parameters.Add("@IsForceCardNo", SqlDbType.NVarChar).Value = drServer("IsForceCardNo")
                cmd.Parameters.Add("@IsForceApprovalCode", SqlDbType.NVarChar).Value = drServer("IsForceApprovalCode")
                cmd.Parameters.Add("@DisplayButtonText", SqlDbType.NVarChar).Value = drServer("DisplayButtonText")
                ' ToString turns a null shortcut key into an empty string. The other fields pass
                ' DBNull through unchanged.
                cmd.Parameters.Add("@POSShortCutKey", SqlDbType.NVarChar).Value = drServer("POSShortCutKey").ToString
                cmd.Parameters.Add("@IsForceCheckUniqueCardNo", SqlDbType.NVarChar).Value = drServer("IsForceCheckUniqueCardNo")

                ' Versions are compared as plain strings, one character at a time, so the test
                ' holds only while both values keep this zero-padded "YYYY.N Build NNNN" layout.
                ' For example, "2024.4 Build 0006" >= "2024.4 Build 0000" is true because "6"
                ' sorts after "0" at the first place they differ. An unpadded "Build 12" would
                ' sort above "Build 0100". The extra parameters are sent only when both the POS
                ' and the module reach the version, and drServer must then have these columns,
                ' because reading a column a DataRow lacks throws.
                If SmartUpdaterInfo.Instance().POSVersion >= "2022.3 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2022.3 Build 0000" Then
                    ' No size is given for the VarBinary parameter, so SqlClient takes the length
                    ' from the byte array in the row.
                    cmd.Parameters.Add("@DisplayButtonImage", SqlDbType.VarBinary).Value = drServer("DisplayButtonImage")
                    cmd.Parameters.Add("@IsEnableDeposit", SqlDbType.NVarChar).Value = drServer("IsEnableDeposit")
                End If

                ' Passing a later gate implies passing every earlier one, because the thresholds
                ' rise. The procedure therefore receives 19, 21, 22 or 23 parameters. For example,
                ' a POS and module both at "2024.4 Build 0003" send the 19 base values, the two
                ' 2022.3 extras and IsExcludeEInvoiceAmount, which makes 22.
                If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.4 Build 0000" Then
                    cmd.Parameters.Add("@IsExcludeEInvoiceAmount", SqlDbType.NVarChar).Value = drServer("IsExcludeEInvoiceAmount")
                End If

                If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000" Then
                    cmd.Parameters.Add("@IsCalculateOtherBalance", SqlDbType.NVarChar).Value = drServer("IsCalculateOtherBalance")
                End If

                ' The errors of each row are added to eRscMaster. .Result waits for each row to be
                ' written before the next one starts, so rows go in server order.
                Dim eRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                ' An empty list means the row was written. Otherwise the list is flattened through
                ' Text into a single entry of eRscMaster, and the loop still moves on to the next
                ' server row.
                If eRscUpsert.Count > 0 Then
                    eRscMaster.Add(eRscUpsert.Text)
                End If

            End Using

        Next

        Dim dtOnline As DataTable
        Dim smartclientCmd As SmartSQLClientCommand

        ' The local codes are read after every upsert has finished, so codes just written from the
        ' server are present. Each one is then checked against dtServerData.
        smartclientCmd = New SmartSQLClientCommand("Select AcPaymentCode From AcPayment")
        dtOnline = smartclientCmd.ExecuteDataTable(eRscMaster)

        ' If eRscMaster still holds an error here, from the server read or the local read, the
        ' whole delete pass is skipped. Otherwise an empty dtServerData would make every local
        ' code look removed, and all of them would be deleted.
        If eRscMaster.Count = 0 Then

            ' The bar now counts local rows, not server rows.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtOnline.Rows.Count)

            ' Despite the loop variable's name, these rows come from the local AcPayment read just
            ' above.
            For Each drServer As DataRow In dtOnline.Rows

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                Application.DoEvents()
                Dim oRow() As DataRow

                ' SmartCommand serves here only to build a filter expression for DataTable.Select.
                ' GenerateScript places the code value into that text, and nothing is sent to a
                ' database.
                oSmartCmd = New SmartCommand("AcPaymentCode=@AcPaymentCode#s")
                oSmartCmd.SetParameter("AcPaymentCode", drServer("AcPaymentCode").ToString)
                ' The match runs against the in-memory server table, not the database.
                ' DataTable.Select follows the table's CaseSensitive setting, which is false
                ' unless changed. Codes that differ only in letter case therefore count as present
                ' and are kept.
                oRow = dtServerData.Select(oSmartCmd.GenerateScript(oSmartCmd.SQL, False))

                ' Example: the server returns codes A and B while the local table holds A, B and
                ' C. Only C finds no match, so one delete statement runs for it.
                If oRow.Length = 0 Then
                    'Delete the record if ther server don't have it.
                    smartclientCmd = New SmartSQLClientCommand("Delete From AcPayment Where AcPaymentCode=@AcPaymentCode#s")
                    smartclientCmd.SetParameter("AcPaymentCode", drServer("AcPaymentCode").ToString)

                    Dim eRsc As New SmartAccErrMsgList()

                    ' The list created on the line above is replaced by the one the call returns.
                    ' .Result blocks until the delete completes, so deletes also run one at a time
                    ' in local-table order.
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(smartclientCmd.GenerateScript(smartclientCmd.SQL)).Result

                    If eRsc.Count > 0 Then

                        eRscMaster.Add(eRsc.Text)

                    End If

                End If

            Next

        End If

        ' The next phase mirrors at most one active AciPay88Store row for this location into the
        ' local AciPay88Setting table, or empties that table when the server returns none.
        Dim dtServerDataPayment As DataTable

        ' TOP(1) means at most one active store per location is used, so the loop below runs once
        ' or not at all.
        oSmartCmd = New SmartCommand("SELECT TOP(1) MerchantID, MerchantKey, IsSandBox FROM AciPay88Store WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        ' The same location value as the payment-type read, taken from GetPOSCounterDownload.
        oSmartCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)
        dtServerDataPayment = oSmartCmd.ExecuteDataTable(eRscMaster)

        ' eRscMaster gathers errors from every earlier step in this method. Any earlier failure
        ' skips both the iPay88 update and its delete branch, so the local setting stays as it
        ' was.
        If eRscMaster.Count = 0 Then

            ' An empty result is read as "no active store for this location". The else branch then
            ' wipes the local setting rather than keeping the previous merchant values.
            If dtServerDataPayment.Rows.Count > 0 Then

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerDataPayment.Rows.Count)

                For Each drServer As DataRow In dtServerDataPayment.Rows

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim cmd As SmartSQLClientCommand
                    ' The setting table is treated as holding one row. It inserts when the table
                    ' is empty; otherwise the UPDATE has no WHERE and overwrites every row.
                    cmd = New SmartSQLClientCommand("IF NOT EXISTS(SELECT 1 FROM AciPay88Setting)INSERT INTO AciPay88Setting (MerchantId, MerchantKey, IsSandbox, Entrydate)VALUES (@MerchantId#s, @MerchantKey#s, @IsSandBox#s, GETDATE())ELSE UPDATE AciPay88Setting SET MerchantId = @MerchantId#s, MerchantKey = @MerchantKey#s, IsSandbox = @IsSandBox#s, Entrydate = GETDATE()")
                    ' ToString turns a null MerchantId, MerchantKey or IsSandBox into an empty
                    ' string before it is written, so these columns never receive NULL from this
                    ' path.
                    cmd.SetParameter("MerchantId", drServer("MerchantId").ToString)
                    cmd.SetParameter("MerchantKey", drServer("MerchantKey").ToString)
                    cmd.SetParameter("IsSandBox", drServer("IsSandBox").ToString)
                    ' Unlike the payment-type writes, the result of this call is not read through
                    ' .Result here. Instead eRscMaster is handed to the call itself.
                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)

                Next

            Else

                Dim cmd As SmartSQLClientCommand
                ' This branch runs only when the read succeeded with zero rows. A failed read is
                ' caught by the error check above and leaves the table alone.
                cmd = New SmartSQLClientCommand("DELETE FROM AciPay88Setting")
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)

            End If

        End If

        ' This uses the same string comparison. A value with no hotfix part, such as "2023.1 Build
        ' 0000", is a prefix of "2023.1 Build 0000 Hotfix 0008" and so sorts below it, which fails
        ' the gate.
        If (SmartUpdaterInfo.Instance().POSVersion >= "2023.1 Build 0009" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2023.1 Build 0000 Hotfix 0008") Then

            ' This must run before any statement below that reads or writes AcGkashSetting.
            SmartUpdaterInfo.Create_Table_AcGkashSetting_ToPOSDB()
            ' The gate above is the only guard for this phase. When it fails, AcGkashSetting is
            ' neither created, filled nor cleared.
            Dim dtGkashServerData As DataTable

            ' Same query shape as the AciPay88Store read, plus MerchantTerminalID, and again
            ' limited to one active row for the location.
            oSmartCmd = New SmartCommand("SELECT TOP(1) MerchantID, MerchantKey, IsSandBox, MerchantTerminalID FROM AcGkashStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")

            oSmartCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)

            dtGkashServerData = oSmartCmd.ExecuteDataTable(eRscMaster)

            ' Errors from every earlier phase count here too. One failed payment-type write
            ' therefore also blocks this update and its delete branch.
            If eRscMaster.Count = 0 Then

                If dtGkashServerData.Rows.Count > 0 Then

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)

                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtGkashServerData.Rows.Count)

                    For Each drGkashServerData As DataRow In dtGkashServerData.Rows

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                        Application.DoEvents

                        Dim cmd As SmartSQLClientCommand

                        ' Same insert-or-overwrite shape as AciPay88Setting, with
                        ' MerchantTerminalID written in both branches. The script is rendered
                        ' through the #s placeholders like the other SmartSQLClientCommand writes.
                        cmd = New SmartSQLClientCommand("IF NOT EXISTS(SELECT 1 FROM AcGkashSetting)INSERT INTO AcGkashSetting (MerchantId, MerchantKey, IsSandbox, Entrydate, MerchantTerminalID)VALUES (@MerchantId#s, @MerchantKey#s, @IsSandBox#s, GETDATE(), @MerchantTerminalID#s)ELSE UPDATE AcGkashSetting SET MerchantId = @MerchantId#s, MerchantKey = @MerchantKey#s, IsSandbox = @IsSandBox#s, Entrydate = GETDATE(), MerchantTerminalID = @MerchantTerminalID#s")

                        cmd.SetParameter("MerchantId", drGkashServerData("MerchantId").ToString)

                        cmd.SetParameter("MerchantKey", drGkashServerData("MerchantKey").ToString)

                        cmd.SetParameter("IsSandBox", drGkashServerData("IsSandBox").ToString)

                        ' MerchantTerminalID gets the same ToString treatment, so a null terminal
                        ' ID is stored as an empty string.
                        cmd.SetParameter("MerchantTerminalID", drGkashServerData("MerchantTerminalID").ToString)

                        cmd.ExecuteNonQueryCommandAsync(eRscMaster)

                    Next

                Else

                    Dim cmd As SmartSQLClientCommand

                    ' Clears the local setting when this location has no active store on the
                    ' server.
                    cmd = New SmartSQLClientCommand("DELETE FROM AcGkashSetting")

                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)

                End If

            End If

        End If

        ' Checks that the setting table exists. If it does not, SarawakPay settings are neither
        ' written nor cleared.
        Dim smartSQLClientCommandSarawakPay = New SmartSQLClientCommand("select name from dbo.sysobjects where id = object_id(N'[AcSarawakPayPaymentSetting]')")

        ' For a missing table, object_id returns NULL, so the sysobjects query returns no rows and
        ' the whole SarawakPay block is skipped.
        If smartSQLClientCommandSarawakPay.ExecuteDataTable().Rows.Count > 0 Then

            Dim dtSarawakPayServerData As DataTable

            ' Five columns are read for one active store of this location. IsActive is read as
            ' well, but the filter means it is always 'Y'.
            oSmartCmd = New SmartCommand("SELECT TOP(1) MerchantID, IsActive, BaseApiURL, MerchantRSAPrivateKey, SarawakPayRSAPublicKey FROM AcSarawakPayStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")

            oSmartCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)

            ' Like the earlier phases, a failed read adds to eRscMaster and stops both the write
            ' and the delete branch below.
            dtSarawakPayServerData = oSmartCmd.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then

                ' One row gives an upsert. Zero rows clear AcSarawakPayPaymentSetting.
                If dtSarawakPayServerData.Rows.Count > 0 Then

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)

                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSarawakPayServerData.Rows.Count)

                    For Each drSarawakPayermentServerData As DataRow In dtSarawakPayServerData.Rows

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                        Application.DoEvents

                        ' This script uses plain @ names instead of #s placeholders. It runs as an
                        ' ordinary SqlCommand with real parameters rather than being rendered into
                        ' text by GenerateScript.
                        Dim sb = New StringBuilder()
                        sb.AppendLine("IF NOT EXISTS(SELECT 1 FROM AcSarawakPayPaymentSetting)")
                        sb.AppendLine("BEGIN")
                        sb.AppendLine("    INSERT INTO AcSarawakPayPaymentSetting (MerchantID, BaseApiUrl, IsActive, MerchantRSAPrivateKey, SarawakPayRSAPublicKey)")
                        sb.AppendLine("    VALUES (@MerchantID, @BaseApiUrl, @IsActive, @MerchantRSAPrivateKey, @SarawakPayRSAPublicKey)")
                        sb.AppendLine("END")
                        sb.AppendLine("ELSE ")
                        sb.AppendLine("BEGIN")
                        sb.AppendLine("    UPDATE AcSarawakPayPaymentSetting SET MerchantID = @MerchantID, BaseApiUrl = @BaseApiUrl, IsActive = @IsActive, MerchantRSAPrivateKey = @MerchantRSAPrivateKey, SarawakPayRSAPublicKey = @SarawakPayRSAPublicKey")
                        sb.AppendLine("END")

                        Dim cmd As New SqlClient.SqlCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = sb.ToString
                        ' A 120-second timeout, four times the SqlCommand default of 30.
                        cmd.CommandTimeout = 120

                        ' Using disposes the command after each row, and the next pass builds a
                        ' new one.
                        Using cmd2 As SqlClient.SqlCommand = cmd
                            ' Every value goes through ToString, so a null column is stored as an
                            ' empty string rather than NULL. IsActive takes the store's value,
                            ' which the query limits to 'Y'.
                            cmd2.Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = drSarawakPayermentServerData("MerchantID").ToString()
                            cmd2.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drSarawakPayermentServerData("IsActive").ToString()
                            cmd2.Parameters.Add("@BaseApiURL", SqlDbType.NVarChar).Value = drSarawakPayermentServerData("BaseApiURL").ToString()
                            cmd2.Parameters.Add("@MerchantRSAPrivateKey", SqlDbType.NVarChar).Value = drSarawakPayermentServerData("MerchantRSAPrivateKey").ToString()
                            cmd2.Parameters.Add("@SarawakPayRSAPublicKey", SqlDbType.NVarChar).Value = drSarawakPayermentServerData("SarawakPayRSAPublicKey").ToString()

                            Dim eRsc As New SmartAccErrMsgList()

                            ' .Result blocks until the write finishes. Errors are copied into
                            ' eRscMaster only when the returned list is non-empty, in the same
                            ' pattern as the payment-type loop.
                            eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd2).Result

                            If eRsc.Count > 0 Then

                                eRscMaster.Add(eRsc.Text)

                            End If

                        End Using

                    Next

                Else

                    Dim cmd As SmartSQLClientCommand

                    ' Runs only after a successful read that returned no active store for the
                    ' location.
                    cmd = New SmartSQLClientCommand("DELETE FROM AcSarawakPayPaymentSetting")

                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)

                End If

            End If

        End If

        ' Same existence check as above. Without the table, Lalamove settings are neither written
        ' nor cleared.
        Dim smartSQLClientCommandOrderTransfer = New SmartSQLClientCommand("select name from dbo.sysobjects where id = object_id(N'[AcLalamoveAPISetting]')")

        ' Same existence test as for AcSarawakPayPaymentSetting. A missing local table skips the
        ' server read too.
        If smartSQLClientCommandOrderTransfer.ExecuteDataTable().Rows.Count > 0 Then

            Dim dtLalamoveServerData As DataTable

            ' There is no TOP(1) here. When several stores are active for the location, each row
            ' overwrites the single local setting row in turn, and the last row read wins.
            oSmartCmd = New SmartCommand("SELECT AcLalamoveStoreID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey FROM AcLalamoveStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")

            oSmartCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)

            ' All matching active stores are returned, in whatever order the server gives. That
            ' order decides which row's values remain locally.
            dtLalamoveServerData = oSmartCmd.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then

                ' Example: two active stores, S1 then S2. The first pass inserts S1's values, the
                ' second overwrites them with S2's, and the bar goes from 0 to 2.
                If dtLalamoveServerData.Rows.Count > 0 Then

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)

                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLalamoveServerData.Rows.Count)

                    For Each drLalamoveServerData As DataRow In dtLalamoveServerData.Rows

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                        Application.DoEvents

                        ' The update has no WHERE, so every existing local row takes the new
                        ' values, as in the other setting tables.
                        Dim sb = New StringBuilder()
                        sb.AppendLine("IF NOT EXISTS(SELECT 1 FROM AcLalamoveAPISetting)")
                        sb.AppendLine("BEGIN")
                        sb.AppendLine("    INSERT INTO AcLalamoveAPISetting (AcLalamoveStoreID, POSAddress, POSLongitude, POSLatitude, AcStockIDShipping, AcStockUOMIDShipping, LalamoveApiKey, LalamoveSecret, ApiVersion, ApiBaseUrl, UN_Locode, GoogleMapApiKey, IsEnableGoogleMapApiKey)")
                        sb.AppendLine("    VALUES (@AcLalamoveStoreID, @POSAddress, @POSLongitude, @POSLatitude, @AcStockIDShipping, @AcStockUOMIDShipping, @LalamoveApiKey, @LalamoveSecret, @ApiVersion, @ApiBaseUrl, @UN_Locode, @GoogleMapApiKey, @IsEnableGoogleMapApiKey)")
                        sb.AppendLine("END")
                        sb.AppendLine("ELSE ")
                        sb.AppendLine("BEGIN")
                        sb.AppendLine("    UPDATE AcLalamoveAPISetting SET AcLalamoveStoreID=@AcLalamoveStoreID, POSAddress=@POSAddress, POSLongitude=@POSLongitude, POSLatitude=@POSLatitude, AcStockIDShipping=@AcStockIDShipping, AcStockUOMIDShipping=@AcStockUOMIDShipping, LalamoveApiKey=@LalamoveApiKey, LalamoveSecret=@LalamoveSecret, ApiVersion=@ApiVersion, ApiBaseUrl=@ApiBaseUrl, UN_Locode=@UN_Locode, GoogleMapApiKey=@GoogleMapApiKey, IsEnableGoogleMapApiKey=@IsEnableGoogleMapApiKey ")
                        sb.AppendLine("END")

                        Dim cmd As New SqlClient.SqlCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = sb.ToString
                        ' Same 120-second timeout as the SarawakPay command.
                        cmd.CommandTimeout = 120

                        Using cmd2 As SqlClient.SqlCommand = cmd
                            ' Text columns go through ToString, so nulls become empty strings.
                            ' Only the two coordinates keep NULL, through the DBNull checks below.
                            cmd2.Parameters.Add("@AcLalamoveStoreID", SqlDbType.NVarChar).Value = drLalamoveServerData("AcLalamoveStoreID").ToString()
                            cmd2.Parameters.Add("@POSAddress", SqlDbType.NVarChar).Value = drLalamoveServerData("POSAddress").ToString()
                            ' A store with no coordinates has them passed through as NULL.
                            cmd2.Parameters.Add("@POSLongitude", SqlDbType.Decimal).Value = If(IsDBNull(drLalamoveServerData("POSLongitude")), CObj(DBNull.Value), Convert.ToDecimal(drLalamoveServerData("POSLongitude")))
                            ' Latitude follows the same rule as longitude. Convert.ToDecimal is
                            ' reached only for non-null values, where it would otherwise throw on
                            ' DBNull.
                            cmd2.Parameters.Add("@POSLatitude", SqlDbType.Decimal).Value = If(IsDBNull(drLalamoveServerData("POSLatitude")), CObj(DBNull.Value), Convert.ToDecimal(drLalamoveServerData("POSLatitude")))
                            cmd2.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = drLalamoveServerData("AcStockIDShipping").ToString()
                            cmd2.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = drLalamoveServerData("AcStockUOMIDShipping").ToString()
                            cmd2.Parameters.Add("@LalamoveApiKey", SqlDbType.NVarChar).Value = drLalamoveServerData("LalamoveApiKey").ToString()
                            cmd2.Parameters.Add("@LalamoveSecret", SqlDbType.NVarChar).Value = drLalamoveServerData("LalamoveSecret").ToString()
                            cmd2.Parameters.Add("@ApiVersion", SqlDbType.NVarChar).Value = drLalamoveServerData("ApiVersion").ToString()
                            cmd2.Parameters.Add("@ApiBaseUrl", SqlDbType.NVarChar).Value = drLalamoveServerData("ApiBaseUrl").ToString()
                            cmd2.Parameters.Add("@UN_Locode", SqlDbType.NVarChar).Value = drLalamoveServerData("UN_Locode").ToString()
                            cmd2.Parameters.Add("@GoogleMapApiKey", SqlDbType.NVarChar).Value = drLalamoveServerData("GoogleMapApiKey").ToString()
                            ' IsEnableGoogleMapApiKey is sent as text along with the key itself.
                            ' Nothing here checks it against the key being present.
                            cmd2.Parameters.Add("@IsEnableGoogleMapApiKey", SqlDbType.NVarChar).Value = drLalamoveServerData("IsEnableGoogleMapApiKey").ToString()

                            Dim eRsc As New SmartAccErrMsgList()

                            ' Each row's write is waited on before the next row starts, so the
                            ' overwrite order matches the server row order.
                            eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd2).Result

                            If eRsc.Count > 0 Then
                                eRscMaster.Add(eRsc.Text)
                            End If

                        End Using

                    Next

                Else

                    Dim cmd As SmartSQLClientCommand

                    ' Clears the Lalamove settings when the location has no active store on the
                    ' server.
                    cmd = New SmartSQLClientCommand("DELETE FROM AcLalamoveAPISetting")

                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)

                End If

            End If

        End If

        ' Each helper writes its own "End" log entry holding all errors gathered so far, so one
        ' run can log "End" up to three times. The last two helpers write none when they exit
        ' early at their table check.
        DoSyncCustomerPaymentCode(pbarMaster, eRscMaster)
        ' The helpers run in this order and share eRscMaster. Each checks eRscMaster.Count after
        ' its own server read, so an error anywhere earlier in the sync makes the later helpers
        ' skip their writes while still logging.
        DoSyncSPPRHBDuitNow(pbarMaster, eRscMaster)
        DoSyncFinexusMerchant(pbarMaster, eRscMaster)

    End Sub

    ''' <summary>
    ''' Gated by version, this replaces the local AcCustomerPaymentCodeAs with every active server
    ''' row. It builds one script in a StringBuilder (truncate, then one insert per row), sends it
    ''' as a single transaction, clears the table again when the server has no rows, and finally
    ''' writes an End log entry with every error gathered so far.
    ''' </summary>
    Private Sub DoSyncCustomerPaymentCode(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim tmpCmd As SmartCommand
        Dim newTable As DataTable = Nothing
        Dim newSql As StringBuilder

        'AcCustomerPaymentCodeAs
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.3 Build 0013" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0010" Then
            ' All active rows are taken, with no location filter.
            tmpCmd = New SmartCommand("Select a.* From AcCustomerPaymentCodeAs a WHERE a.IsActive = 'Y'")
            ' The rows are read into memory before any local change is made, so a failed read
            ' leaves the local table as it was.
            newTable = tmpCmd.ExecuteDataTable(eRscMaster)
            ' eRscMaster already holds any error from SynchronizeData, so a failure in an earlier
            ' phase also skips this rebuild and keeps the previous local rows.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, newTable.Rows.Count)

                ' NOCOUNT suppresses the row-count messages for each statement in the batch, which
                ' may run to hundreds of inserts.
                newSql = New StringBuilder()
                ' The script is built in memory and sent as one batch. With XACT_ABORT on, any
                ' runtime error rolls back the whole transaction. The truncate and the inserts
                ' land together or not at all, so the table is never left half filled.
                newSql.AppendLine("SET NOCOUNT ON")
                newSql.AppendLine("SET XACT_ABORT ON")
                newSql.AppendLine("BEGIN TRAN")

                Try
                    'AcCustomerPaymentCodeAs
                    newSql.AppendLine("Truncate Table AcCustomerPaymentCodeAs")
                    ' The bar's maximum is the row count set above, so it reaches the end after
                    ' the last insert is rendered.
                    For Each dr As DataRow In newTable.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' A new command is made for each row. GenerateScript renders the values
                        ' into literal SQL so that every insert can travel in the same text batch.
                        Dim newCmd As New SmartSQLClientCommand("Insert Into AcCustomerPaymentCodeAs (AcCustomerPaymentCodeAsID,AcCustomerID,AcPaymentCode,IsActive,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcCustomerPaymentCodeAsID#s, @AcCustomerID#s, @AcPaymentCode#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n)")

                        newCmd.SetParameter("AcCustomerPaymentCodeAsID", dr("AcCustomerPaymentCodeAsID").ToString)
                        newCmd.SetParameter("AcCustomerID", dr("AcCustomerID").ToString)
                        newCmd.SetParameter("AcPaymentCode", dr("AcPaymentCode").ToString)
                        newCmd.SetParameter("IsActive", dr("IsActive").ToString)
                        newCmd.SetParameter("CreateBy", dr("CreateBy").ToString)
                        ' Convert.ToDateTime and Convert.ToInt32 throw on DBNull. That sends
                        ' control to the Catch below with only the inserts built so far in the
                        ' script.
                        newCmd.SetParameter("CreateDate", Convert.ToDateTime(dr("CreateDate")))
                        newCmd.SetParameter("EditBy", dr("EditBy").ToString)
                        newCmd.SetParameter("EditDate", Convert.ToDateTime(dr("EditDate")))
                        newCmd.SetParameter("Stamp", Convert.ToInt32(dr("Stamp")))

                        ' Only the rendered text is kept. The per-row command is never executed by
                        ' itself.
                        newSql.AppendLine(newCmd.GenerateScript(newCmd.SQL))
                    Next

                    ' COMMIT is appended only after every row has rendered without throwing. The
                    ' whole script then goes out as one command through the method without the
                    ' Async suffix.
                    newSql.AppendLine("COMMIT")
                    Dim cmdNew = New SmartSQLClientCommand(newSql.ToString())
                    cmdNew.ExecuteNonQueryCommand()

                Catch ex As Exception
                    ' This is reached when building the script throws, for example
                    ' Convert.ToDateTime on a null date. The partial script then runs as BEGIN
                    ' TRAN, TRUNCATE, the inserts built so far, then ROLLBACK. That leaves the
                    ' local table unchanged.
                    newSql.AppendLine("ROLLBACK")
                    ' The partial script still goes to the database so that the opened transaction
                    ' is closed by its ROLLBACK.
                    Dim cmdNew = New SmartSQLClientCommand(newSql.ToString())
                    cmdNew.ExecuteNonQueryCommand()
                    ' AddFmt records the exception message, and the method goes on to the zero-row
                    ' check and the End log entry.
                    eRscMaster.AddFmt(ex.Message)
                End Try

                'Delete the record if ther server don't have it.
                If newTable.Rows.Count = 0 Then
                    ' With zero server rows, the script above held only the truncate. This
                    ' separate delete then runs outside that transaction, and any exception it
                    ' raises is added to eRscMaster.
                    Try
                        Dim delCmd = New SmartSQLClientCommand("DELETE FROM AcCustomerPaymentCodeAs")
                        delCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                    Catch ex As Exception
                        eRscMaster.AddFmt(ex.Message)
                    End Try

                End If

            End If

        End If

        ' eRscMaster carries errors from the whole sync so far, not only from this helper.
        If eRscMaster.Count > 0 Then
            ' The End entry lists every error gathered since the Start entry. The same messages
            ' can therefore appear again in the End entries of the next two helpers.
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog($"End", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds three local tables from the server for this location. AcSPPRHBDuitNowStore is
    ''' truncated and refilled; each distinct AcSPPStoreID it references is fetched and replaced;
    ''' then each distinct store and user pair is fetched and replaced. Replacements go into one
    ''' transactional script, while removals for records the server no longer has run at once
    ''' through separate commands.
    ''' </summary>
    Private Sub DoSyncSPPRHBDuitNow(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim tmpCmd As SmartCommand
        Dim newTable As DataTable = Nothing
        Dim newSql As StringBuilder

        'AcSPPRHBDuitNow
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0006" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.4 Build 0000 Hotfix 0009" Then

            ' Leaving here skips the End log entry at the bottom of this helper.
            If Not SmartSQLClient.Instance.IsPOSTableExists("AcSPPRHBDuitNowStore") Then Exit Sub

            ' Only active store rows are read, so a row deactivated on the server disappears
            ' locally after the truncate.
            tmpCmd = New SmartCommand("Select a.* From AcSPPRHBDuitNowStore a WHERE a.IsActive = 'Y' AND a.AcLocationID = @AcLocationID#s")
            ' Only this location's active store rows are read. The truncate below still empties
            ' the whole local table first.
            tmpCmd.SetParameter("AcLocationID", SmartClientEmbeddedDB.Instance.AcLocationID)
            ' The location here comes from SmartClientEmbeddedDB.Instance.AcLocationID, not from
            ' GetPOSCounterDownload as in SynchronizeData.
            newTable = tmpCmd.ExecuteDataTable(eRscMaster)
            ' Any earlier error in the sync skips all three tables, including the zero-row deletes
            ' at the end.
            If eRscMaster.Count = 0 Then

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, newTable.Rows.Count)

                newSql = New StringBuilder()
                newSql.AppendLine("SET NOCOUNT ON")
                newSql.AppendLine("SET XACT_ABORT ON")
                newSql.AppendLine("BEGIN TRAN")

                Try
                    ' The truncate is the first statement inside the transaction, so a rollback
                    ' restores the previous store rows.
                    newSql.AppendLine("Truncate Table AcSPPRHBDuitNowStore")

                    For Each dr As DataRow In newTable.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' The #s, #t and #n suffixes match the values passed below: strings,
                        ' DateTime values and Int32 values.
                        Dim newCmd As New SmartSQLClientCommand("Insert Into AcSPPRHBDuitNowStore (AcSPPRHBDuitNowStoreID,AcSPPRHBDuitNowStoreDesc,AcCompanyID,AcLocationID,AcTerminalID,IsActive,AcSPPStoreID,AcSPPRHBDuitNowUserID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Values (@AcSPPRHBDuitNowStoreID#s, @AcSPPRHBDuitNowStoreDesc#s, @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s, @IsActive#s, @AcSPPStoreID#s, @AcSPPRHBDuitNowUserID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n)")

                        newCmd.SetParameter("AcSPPRHBDuitNowStoreID", dr("AcSPPRHBDuitNowStoreID").ToString)
                        newCmd.SetParameter("AcSPPRHBDuitNowStoreDesc", dr("AcSPPRHBDuitNowStoreDesc").ToString)
                        newCmd.SetParameter("AcCompanyID", dr("AcCompanyID").ToString)
                        newCmd.SetParameter("AcLocationID", dr("AcLocationID").ToString)
                        newCmd.SetParameter("AcTerminalID", dr("AcTerminalID").ToString)
                        newCmd.SetParameter("IsActive", dr("IsActive").ToString)
                        newCmd.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString)
                        newCmd.SetParameter("AcSPPRHBDuitNowUserID", dr("AcSPPRHBDuitNowUserID").ToString)
                        newCmd.SetParameter("CreateBy", dr("CreateBy").ToString)
                        newCmd.SetParameter("CreateDate", Convert.ToDateTime(dr("CreateDate")))
                        newCmd.SetParameter("EditBy", dr("EditBy").ToString)
                        newCmd.SetParameter("EditDate", Convert.ToDateTime(dr("EditDate")))
                        newCmd.SetParameter("Stamp", Convert.ToInt32(dr("Stamp")))

                        ' Each store row adds one insert line. The dependent tables are scripted
                        ' afterwards from the same newTable.
                        newSql.AppendLine(newCmd.GenerateScript(newCmd.SQL))
                    Next

                    Dim drcol As DataTable

                    ' ToTable(True, ...) keeps distinct values. Store rows with AcSPPStoreID A, A,
                    ' B give two rows, A and B, so each store is read from the server once.
                    drcol = newTable.DefaultView.ToTable(True, "AcSPPStoreID")

                    ' Each distinct AcSPPStoreID leads to one server read and then either a
                    ' scripted delete-and-insert or an immediate delete.
                    For Each dr As DataRow In drcol.Rows

                        ' One server round trip is made per distinct store.
                        Dim tmpCmd2 = New SmartCommand("Select a.* From AcSPPStore a WHERE a.IsActive = 'Y' AND a.AcSPPStoreID = @AcSPPStoreID#s")

                        ' ToString turns a null store ID into an empty string, so such a row is
                        ' looked up with an empty ID.
                        tmpCmd2.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString)

                        ' This read runs inside the Try around the script. An exception here
                        ' therefore rolls back everything built so far, although read errors
                        ' passed to eRscMaster do not stop the loop.
                        Dim newTable2 As DataTable = tmpCmd2.ExecuteDataTable(eRscMaster)

                        ' A store found on the server gets a scripted delete, so the insert below
                        ' replaces the local row.
                        If newTable2.Rows.Count > 0 Then
                            Try
                                Dim deleteCmd As New StringBuilder()
                                ' This delete goes into the transactional script ahead of the
                                ' insert for the same store. The re-insert then replaces the row
                                ' instead of adding a second copy.
                                deleteCmd.AppendLine("DELETE FROM AcSPPStore WHERE AcSPPStoreID = @AcSPPStoreID#s")

                                Dim deletescriptCmd = New SmartCommand(deleteCmd.ToString)
                                deletescriptCmd.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString())
                                ' The one-argument GenerateScript overload renders the delete with
                                ' its value in place before it is added to the batch.
                                newSql.AppendLine(deletescriptCmd.GenerateScript(False))
                            Catch ex As Exception
                                eRscMaster.AddFmt(ex.Message)
                            End Try

                        End If

                        ' Zero rows here means no insert, and control falls to the immediate
                        ' delete below.
                        For Each dr2 As DataRow In newTable2.Rows

                            ' Twenty-two columns are copied from the server AcSPPStore row. Every
                            ' text column goes through ToString, so nulls become empty strings.
                            Dim newCmd2 As New SmartSQLClientCommand("Insert Into AcSPPStore (AcSPPStoreID,AcSPPStoreDesc,AcCompanyID,IsActive,SPPTenantID,SPPAPIClientID,SPPAPIClientSecret,SPPAPIBaseUrl,SPPAPIVersion,SPPGetTokenEndPoint,SPPRefreshTokenEndPoint,SPPGetUsersEndPoint,SPPRHBDuitNowQRImageEndPoint,SPPRHBDuitNowQRTransactionInquiryEndPoint,SPPRHBDuitNowQRUpdateTransactionStatusInquiryEndPoint,CreateBy,CreateDate,EditBy,EditDate,Stamp,SPPGetRHBReflexTokenEndPoint,SPPGetActiveRHBUsersEndPoint) Values (@AcSPPStoreID#s,@AcSPPStoreDesc#s,@AcCompanyID#s,@IsActive#s,@SPPTenantID#s,@SPPAPIClientID#s,@SPPAPIClientSecret#s,@SPPAPIBaseUrl#s,@SPPAPIVersion#s,@SPPGetTokenEndPoint#s,@SPPRefreshTokenEndPoint#s,@SPPGetUsersEndPoint#s,@SPPRHBDuitNowQRImageEndPoint#s,@SPPRHBDuitNowQRTransactionInquiryEndPoint#s,@SPPRHBDuitNowQRUpdateTransactionStatusInquiryEndPoint#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@SPPGetRHBReflexTokenEndPoint#s,@SPPGetActiveRHBUsersEndPoint#s)")

                            newCmd2.SetParameter("AcSPPStoreID", dr2("AcSPPStoreID").ToString)
                            newCmd2.SetParameter("AcSPPStoreDesc", dr2("AcSPPStoreDesc").ToString)
                            newCmd2.SetParameter("AcCompanyID", dr2("AcCompanyID").ToString)
                            newCmd2.SetParameter("IsActive", dr2("IsActive").ToString)
                            newCmd2.SetParameter("SPPTenantID", dr2("SPPTenantID").ToString)
                            newCmd2.SetParameter("SPPAPIClientID", dr2("SPPAPIClientID").ToString)
                            newCmd2.SetParameter("SPPAPIClientSecret", dr2("SPPAPIClientSecret").ToString)
                            newCmd2.SetParameter("SPPAPIBaseUrl", dr2("SPPAPIBaseUrl").ToString)
                            newCmd2.SetParameter("SPPAPIVersion", dr2("SPPAPIVersion").ToString)
                            newCmd2.SetParameter("SPPGetTokenEndPoint", dr2("SPPGetTokenEndPoint").ToString)
                            newCmd2.SetParameter("SPPRefreshTokenEndPoint", dr2("SPPRefreshTokenEndPoint").ToString)
                            newCmd2.SetParameter("SPPGetUsersEndPoint", dr2("SPPGetUsersEndPoint").ToString)
                            newCmd2.SetParameter("SPPRHBDuitNowQRImageEndPoint", dr2("SPPRHBDuitNowQRImageEndPoint").ToString)
                            newCmd2.SetParameter("SPPRHBDuitNowQRTransactionInquiryEndPoint", dr2("SPPRHBDuitNowQRTransactionInquiryEndPoint").ToString)
                            newCmd2.SetParameter("SPPRHBDuitNowQRUpdateTransactionStatusInquiryEndPoint", dr2("SPPRHBDuitNowQRUpdateTransactionStatusInquiryEndPoint").ToString)
                            newCmd2.SetParameter("CreateBy", dr2("CreateBy").ToString)
                            ' CreateDate, EditDate and Stamp use the throwing Convert calls. One
                            ' null in any store row aborts the whole script.
                            newCmd2.SetParameter("CreateDate", Convert.ToDateTime(dr2("CreateDate")))
                            newCmd2.SetParameter("EditBy", dr2("EditBy").ToString)
                            newCmd2.SetParameter("EditDate", Convert.ToDateTime(dr2("EditDate")))
                            newCmd2.SetParameter("Stamp", Convert.ToInt32(dr2("Stamp")))
                            newCmd2.SetParameter("SPPGetRHBReflexTokenEndPoint", dr2("SPPGetRHBReflexTokenEndPoint").ToString)
                            newCmd2.SetParameter("SPPGetActiveRHBUsersEndPoint", dr2("SPPGetActiveRHBUsersEndPoint").ToString)

                            newSql.AppendLine(newCmd2.GenerateScript(newCmd2.SQL))

                        Next

                        'Delete the record if ther server don't have it.
                        If newTable2.Rows.Count = 0 Then
                            ' These deletes run at once through their own command, users of the
                            ' store first and then the store itself. They are not undone if the
                            ' script later rolls back.
                            Try
                                Dim deleteCmd As New StringBuilder()
                                deleteCmd.AppendLine("DELETE FROM AcSPPRHBDuitNowUser WHERE AcSPPStoreID = @AcSPPStoreID#s")
                                deleteCmd.AppendLine("DELETE FROM AcSPPStore WHERE AcSPPStoreID = @AcSPPStoreID#s")

                                Dim delCmd = New SmartSQLClientCommand(deleteCmd.ToString)
                                ' The parameter is set once and used by both statements in the
                                ' command text.
                                delCmd.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString)
                                delCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                            Catch ex As Exception
                                eRscMaster.AddFmt(ex.Message)
                            End Try

                        End If

                    Next

                    ' The user pass runs after every store pass, so the user deletes and inserts
                    ' follow the store replacements in the script.
                    Dim drcol2 As DataTable

                    ' Distinct store and user pairs. The rows (A,1), (A,1), (A,2) give (A,1) and
                    ' (A,2), so each user is fetched once.
                    drcol2 = newTable.DefaultView.ToTable(True, "AcSPPStoreID", "AcSPPRHBDuitNowUserID")

                    For Each dr As DataRow In drcol2.Rows

                        ' A user is fetched only while active and still under the same store, so a
                        ' user moved to another store counts as missing here.
                        Dim tmpCmd2 = New SmartCommand("Select a.* From AcSPPRHBDuitNowUser a WHERE a.IsActive = 'Y' AND a.AcSPPStoreID = @AcSPPStoreID#s AND a.AcSPPRHBDuitNowUserID = @AcSPPRHBDuitNowUserID#s")

                        tmpCmd2.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString)

                        tmpCmd2.SetParameter("AcSPPRHBDuitNowUserID", dr("AcSPPRHBDuitNowUserID").ToString)

                        ' Like the store read, a thrown exception here sends the whole script to
                        ' the rollback path.
                        Dim newTable2 As DataTable = tmpCmd2.ExecuteDataTable(eRscMaster)

                        ' A found user gets a scripted delete keyed on both IDs, followed by its
                        ' re-insert.
                        If newTable2.Rows.Count > 0 Then
                            Try
                                Dim deleteCmd As New StringBuilder()
                                deleteCmd.AppendLine("DELETE FROM AcSPPRHBDuitNowUser WHERE AcSPPStoreID = @AcSPPStoreID#s AND AcSPPRHBDuitNowUserID = @AcSPPRHBDuitNowUserID#s")

                                Dim deletescriptCmd = New SmartCommand(deleteCmd.ToString)
                                deletescriptCmd.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString())
                                deletescriptCmd.SetParameter("AcSPPRHBDuitNowUserID", dr("AcSPPRHBDuitNowUserID").ToString())
                                ' Same delete-then-insert order as for stores, keyed on both store
                                ' and user.
                                newSql.AppendLine(deletescriptCmd.GenerateScript(False))
                            Catch ex As Exception
                                eRscMaster.AddFmt(ex.Message)
                            End Try

                        End If

                        ' The server query matches on both IDs, so this loop normally inserts one
                        ' row per pair.
                        For Each dr2 As DataRow In newTable2.Rows

                            Dim newCmd2 As New SmartSQLClientCommand("Insert Into AcSPPRHBDuitNowUser (AcSPPRHBDuitNowUserID,AcSPPStoreID,ItemNo,ItemDisplaySeq,AcCompanyID,ItemRemark1,IsActive,SPPClientID,SPPClientSecret,SPPRoleID,RHBDuitNowOutletID,RHBDuitNowOutletName,RHBDuitNowManagerID,RHBDuitNowManagerName,IsValidSPPClientID,SPPClientIDValidateDate,CreateBy,CreateDate,EditBy,EditDate,Stamp,RHBDuitNowMerchantID) Values (@AcSPPRHBDuitNowUserID#s,@AcSPPStoreID#s,@ItemNo#n,@ItemDisplaySeq#n,@AcCompanyID#s,@ItemRemark1#s,@IsActive#s,@SPPClientID#s,@SPPClientSecret#s,@SPPRoleID#s,@RHBDuitNowOutletID#s,@RHBDuitNowOutletName#s,@RHBDuitNowManagerID#s,@RHBDuitNowManagerName#s,@IsValidSPPClientID#s,@SPPClientIDValidateDate#t,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@RHBDuitNowMerchantID#s)")

                            newCmd2.SetParameter("AcSPPRHBDuitNowUserID", dr2("AcSPPRHBDuitNowUserID").ToString)
                            newCmd2.SetParameter("AcSPPStoreID", dr2("AcSPPStoreID").ToString)
                            ' ItemNo and ItemDisplaySeq use Convert.ToInt32, which throws on
                            ' DBNull and ends the script through the Catch.
                            newCmd2.SetParameter("ItemNo", Convert.ToInt32(dr2("ItemNo")))
                            newCmd2.SetParameter("ItemDisplaySeq", Convert.ToInt32(dr2("ItemDisplaySeq")))
                            newCmd2.SetParameter("AcCompanyID", dr2("AcCompanyID").ToString)
                            newCmd2.SetParameter("ItemRemark1", dr2("ItemRemark1").ToString)
                            newCmd2.SetParameter("IsActive", dr2("IsActive").ToString)
                            newCmd2.SetParameter("SPPClientID", dr2("SPPClientID").ToString)
                            newCmd2.SetParameter("SPPClientSecret", dr2("SPPClientSecret").ToString)
                            newCmd2.SetParameter("SPPRoleID", dr2("SPPRoleID").ToString)
                            newCmd2.SetParameter("RHBDuitNowOutletID", dr2("RHBDuitNowOutletID").ToString)
                            newCmd2.SetParameter("RHBDuitNowOutletName", dr2("RHBDuitNowOutletName").ToString)
                            newCmd2.SetParameter("RHBDuitNowManagerID", dr2("RHBDuitNowManagerID").ToString)
                            newCmd2.SetParameter("RHBDuitNowManagerName", dr2("RHBDuitNowManagerName").ToString)
                            newCmd2.SetParameter("IsValidSPPClientID", dr2("IsValidSPPClientID").ToString)
                            ' Convert.ToDateTime would throw on DBNull, so a null validate date is
                            ' written as 1899-01-01. That date stands for a missing value in the
                            ' local table.
                            If dr2("SPPClientIDValidateDate") Is DBNull.Value Then
                                newCmd2.SetParameter("SPPClientIDValidateDate", "1899-01-01")
                            Else
                                newCmd2.SetParameter("SPPClientIDValidateDate", Convert.ToDateTime(dr2("SPPClientIDValidateDate")))
                            End If
                            newCmd2.SetParameter("CreateBy", dr2("CreateBy").ToString)
                            newCmd2.SetParameter("CreateDate", Convert.ToDateTime(dr2("CreateDate")))
                            newCmd2.SetParameter("EditBy", dr2("EditBy").ToString)
                            newCmd2.SetParameter("EditDate", Convert.ToDateTime(dr2("EditDate")))
                            newCmd2.SetParameter("Stamp", Convert.ToInt32(dr2("Stamp")))
                            newCmd2.SetParameter("RHBDuitNowMerchantID", dr2("RHBDuitNowMerchantID").ToString)
                            ' RHBDuitNowMerchantID is written last, matching its place at the end
                            ' of the column list.
                            newSql.AppendLine(newCmd2.GenerateScript(newCmd2.SQL))

                        Next

                        'Delete the record if ther server don't have it.
                        If newTable2.Rows.Count = 0 Then
                            ' An inactive or missing user is removed at once, outside the
                            ' transaction, by store and user ID.
                            Try
                                Dim deleteCmd As New StringBuilder()
                                deleteCmd.AppendLine("DELETE FROM AcSPPRHBDuitNowUser WHERE AcSPPStoreID = @AcSPPStoreID#s AND AcSPPRHBDuitNowUserID = @AcSPPRHBDuitNowUserID#s")

                                Dim delCmd = New SmartSQLClientCommand(deleteCmd.ToString)
                                delCmd.SetParameter("AcSPPStoreID", dr("AcSPPStoreID").ToString)
                                ' Both IDs come from the distinct pair row, not from a server row,
                                ' because there is none.
                                delCmd.SetParameter("AcSPPRHBDuitNowUserID", dr("AcSPPRHBDuitNowUserID").ToString)
                                delCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                            Catch ex As Exception
                                eRscMaster.AddFmt(ex.Message)
                            End Try

                        End If

                    Next

                    ' The store, SPP store and user changes commit together. The deletes at the
                    ' two checks above for inactive stores and users do not wait for this commit.
                    newSql.AppendLine("COMMIT")
                    ' The script is executed only here, after all three tables have been rendered
                    ' into it.
                    Dim cmdNew = New SmartSQLClientCommand(newSql.ToString())
                    cmdNew.ExecuteNonQueryCommand()

                Catch ex As Exception
                    ' Any exception while building, from a Convert call or a read, closes the
                    ' script with ROLLBACK. The truncate and scripted replacements are undone, but
                    ' the immediate deletes are not.
                    newSql.AppendLine("ROLLBACK")
                    Dim cmdNew = New SmartSQLClientCommand(newSql.ToString())
                    cmdNew.ExecuteNonQueryCommand()
                    eRscMaster.AddFmt(ex.Message)
                End Try

                'Delete the record if ther server don't have it.
                If newTable.Rows.Count = 0 Then
                    ' With no active store rows for the location, all three tables are cleared at
                    ' once, not only the rows tied to this location.
                    Try
                        Dim deleteCmd As New StringBuilder()
                        deleteCmd.AppendLine("DELETE FROM AcSPPRHBDuitNowStore;")
                        deleteCmd.AppendLine("DELETE FROM AcSPPRHBDuitNowUser;")
                        deleteCmd.AppendLine("DELETE FROM AcSPPStore;")

                        Dim delCmd = New SmartSQLClientCommand(deleteCmd.ToString)
                        ' The three statements travel as one command text, separated by
                        ' semicolons.
                        delCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                    Catch ex As Exception
                        eRscMaster.AddFmt(ex.Message)
                    End Try

                End If

            End If

        End If

        ' Also reached when the version gate fails. Only the table-existence exit above leaves
        ' without this entry.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog($"End", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Gated by version and by the local table existing, this replaces AcFinexusMerchantStore with
    ''' every active server store. For each distinct store it then replaces that store's terminals
    ''' at this location. All changes are built into one transactional script, and the store and
    ''' terminal tables are cleared when the server has no active stores.
    ''' </summary>
    Private Sub DoSyncFinexusMerchant(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim tmpCmd As SmartCommand
        Dim newTable As DataTable = Nothing
        Dim newSql As StringBuilder

        ' AcFinexusMerchantStore
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0001" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0001" Then
            ' Leaving here skips the End log entry at the bottom of this helper.
            If Not SmartSQLClient.Instance.IsPOSTableExists("AcFinexusMerchantStore") Then Exit Sub

            ' Merchant stores are not filtered by location; only the terminal read below is.
            tmpCmd = New SmartCommand("SELECT * FROM AcFinexusMerchantStore WHERE IsActive = 'Y'")
            ' All active merchant stores are read for every location. Only the terminal reads
            ' below filter by location.
            newTable = tmpCmd.ExecuteDataTable(eRscMaster)

            ' As in the other helpers, any error already in eRscMaster skips the rebuild but still
            ' leads to the End log entry.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, newTable.Rows.Count)

                newSql = New StringBuilder()
                newSql.AppendLine("SET NOCOUNT ON")
                newSql.AppendLine("SET XACT_ABORT ON")
                newSql.AppendLine("BEGIN TRAN")

                Try
                    ' Truncate & Insert AcFinexusMerchantStore
                    newSql.AppendLine("TRUNCATE TABLE AcFinexusMerchantStore")

                    ' Each store row moves the bar one step and adds one rendered insert to the
                    ' script.
                    For Each dr As DataRow In newTable.Rows
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' The statement is joined from several literals. Column and placeholder
                        ' lists must stay in the same order across the pieces.
                        Dim newCmd As New SmartSQLClientCommand("INSERT INTO AcFinexusMerchantStore " &
                            "(AcFinexusMerchantStoreID, AcFinexusMerchantStoreDesc, AcCompanyID, FinexusMerchantID, FinexusMerchantEmail, FinexusSourceSystemCode, " &
                            "FinexusAPIUrl, FinexusECDSAPrivateKey, FinexusECDSAPublicKey, FinexusECPrivateKey, FinexusECPKCS8PrivateKey, FinexusECPublicKey, IsPrintReceipt, " &
                            "IsActive, CreateBy, CreateDate, EditBy, EditDate, Stamp) " &
                            "VALUES (@AcFinexusMerchantStoreID#s, @AcFinexusMerchantStoreDesc#s, @AcCompanyID#s, @FinexusMerchantID#s, @FinexusMerchantEmail#s, @FinexusSourceSystemCode#s, " &
                            "@FinexusAPIUrl#s, @FinexusECDSAPrivateKey#s, @FinexusECDSAPublicKey#s, @FinexusECPrivateKey#s, @FinexusECPKCS8PrivateKey#s, @FinexusECPublicKey#s, @IsPrintReceipt#s, " &
                            "@IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n)")

                        newCmd.SetParameter("AcFinexusMerchantStoreID", dr("AcFinexusMerchantStoreID").ToString)
                        newCmd.SetParameter("AcFinexusMerchantStoreDesc", dr("AcFinexusMerchantStoreDesc").ToString)
                        newCmd.SetParameter("AcCompanyID", dr("AcCompanyID").ToString)
                        newCmd.SetParameter("FinexusMerchantID", dr("FinexusMerchantID").ToString)
                        newCmd.SetParameter("FinexusMerchantEmail", dr("FinexusMerchantEmail").ToString)
                        newCmd.SetParameter("FinexusSourceSystemCode", dr("FinexusSourceSystemCode").ToString)
                        newCmd.SetParameter("FinexusAPIUrl", dr("FinexusAPIUrl").ToString)
                        newCmd.SetParameter("FinexusECDSAPrivateKey", dr("FinexusECDSAPrivateKey").ToString)
                        newCmd.SetParameter("FinexusECDSAPublicKey", dr("FinexusECDSAPublicKey").ToString)
                        newCmd.SetParameter("FinexusECPrivateKey", dr("FinexusECPrivateKey").ToString)
                        newCmd.SetParameter("FinexusECPKCS8PrivateKey", dr("FinexusECPKCS8PrivateKey").ToString)
                        newCmd.SetParameter("FinexusECPublicKey", dr("FinexusECPublicKey").ToString)
                        newCmd.SetParameter("IsPrintReceipt", dr("IsPrintReceipt").ToString)
                        newCmd.SetParameter("IsActive", dr("IsActive").ToString)
                        newCmd.SetParameter("CreateBy", dr("CreateBy").ToString)
                        ' A null CreateDate, EditDate or Stamp throws here and sends the partial
                        ' script to the rollback path.
                        newCmd.SetParameter("CreateDate", Convert.ToDateTime(dr("CreateDate")))
                        newCmd.SetParameter("EditBy", dr("EditBy").ToString)
                        newCmd.SetParameter("EditDate", Convert.ToDateTime(dr("EditDate")))
                        newCmd.SetParameter("Stamp", Convert.ToInt32(dr("Stamp")))

                        ' The insert is only rendered into the batch here; it runs with the COMMIT
                        ' below.
                        newSql.AppendLine(newCmd.GenerateScript(newCmd.SQL))
                    Next

                    ' AcFinexusMerchantTerminalAs
                    Dim drcol As DataTable = newTable.DefaultView.ToTable(True, "AcFinexusMerchantStoreID")

                    ' Example: store rows M1, M1, M2 give two distinct IDs, so two terminal reads
                    ' are made.
                    For Each dr As DataRow In drcol.Rows
                        ' ToString turns a null store ID into an empty string, which is then used
                        ' in both the query and the delete.
                        Dim merchantStoreID As String = dr("AcFinexusMerchantStoreID").ToString()

                        ' Terminals must be active, belong to this store and sit at this POS's
                        ' location.
                        Dim tmpCmd2 As New SmartCommand("SELECT * FROM AcFinexusMerchantTerminalAs WHERE IsActive = 'Y' AND AcFinexusMerchantStoreID = @AcFinexusMerchantStoreID#s AND AcLocationID = @AcLocationID#s")
                        tmpCmd2.SetParameter("AcFinexusMerchantStoreID", merchantStoreID)
                        ' Terminals are limited to this POS's location, even though the stores
                        ' above are not.
                        tmpCmd2.SetParameter("AcLocationID", SmartClientEmbeddedDB.Instance.AcLocationID)

                        ' A thrown read error goes to the Catch and rolls back. An error only
                        ' added to eRscMaster lets the loop continue.
                        Dim newTable2 As DataTable = tmpCmd2.ExecuteDataTable(eRscMaster)

                        ' When the server has no active terminals for a store at this location,
                        ' the local terminal rows for that store are left as they are. Only the
                        ' store table is truncated in the script.
                        If newTable2.Rows.Count > 0 Then
                            ' Delete existing terminals for this merchant store
                            newSql.AppendLine("DELETE FROM AcFinexusMerchantTerminalAs WHERE AcFinexusMerchantStoreID = '" & merchantStoreID.Replace("'", "''") & "'")

                            ' Insert new terminals
                            For Each dr2 As DataRow In newTable2.Rows
                                ' The delete just before this loop writes the store ID as a
                                ' literal, doubling any single quote, so A'B becomes 'A''B'.
                                ' Terminals are then inserted from the server rows.
                                Dim newCmd2 As New SmartSQLClientCommand("INSERT INTO AcFinexusMerchantTerminalAs " &
                                    "(AcFinexusMerchantTerminalAsID, AcFinexusMerchantStoreID, ItemNo, ItemDisplaySeq, AcCompanyID, AcLocationID, AcTerminalID, " &
                                    "ItemRemark1, IsActive, AcFinexusMerchantTerminalID, CreateBy, CreateDate, EditBy, EditDate, Stamp) " &
                                    "VALUES (@AcFinexusMerchantTerminalAsID#s, @AcFinexusMerchantStoreID#s, @ItemNo#n, @ItemDisplaySeq#n, @AcCompanyID#s, @AcLocationID#s, @AcTerminalID#s, " &
                                    "@ItemRemark1#s, @IsActive#s, @AcFinexusMerchantTerminalID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n)")

                                newCmd2.SetParameter("AcFinexusMerchantTerminalAsID", dr2("AcFinexusMerchantTerminalAsID").ToString)
                                newCmd2.SetParameter("AcFinexusMerchantStoreID", dr2("AcFinexusMerchantStoreID").ToString)
                                ' ItemNo and ItemDisplaySeq go through Convert.ToInt32, which
                                ' throws on DBNull.
                                newCmd2.SetParameter("ItemNo", Convert.ToInt32(dr2("ItemNo")))
                                newCmd2.SetParameter("ItemDisplaySeq", Convert.ToInt32(dr2("ItemDisplaySeq")))
                                newCmd2.SetParameter("AcCompanyID", dr2("AcCompanyID").ToString)
                                newCmd2.SetParameter("AcLocationID", dr2("AcLocationID").ToString)
                                newCmd2.SetParameter("AcTerminalID", dr2("AcTerminalID").ToString)
                                newCmd2.SetParameter("ItemRemark1", dr2("ItemRemark1").ToString)
                                newCmd2.SetParameter("IsActive", dr2("IsActive").ToString)
                                newCmd2.SetParameter("AcFinexusMerchantTerminalID", dr2("AcFinexusMerchantTerminalID").ToString)
                                newCmd2.SetParameter("CreateBy", dr2("CreateBy").ToString)
                                newCmd2.SetParameter("CreateDate", Convert.ToDateTime(dr2("CreateDate")))
                                newCmd2.SetParameter("EditBy", dr2("EditBy").ToString)
                                newCmd2.SetParameter("EditDate", Convert.ToDateTime(dr2("EditDate")))
                                newCmd2.SetParameter("Stamp", Convert.ToInt32(dr2("Stamp")))

                                ' Each rendered terminal insert follows its store's delete in the
                                ' batch.
                                newSql.AppendLine(newCmd2.GenerateScript(newCmd2.SQL))
                            Next
                        End If
                    Next

                    ' The store truncate, the inserts, and the terminal deletes and inserts all
                    ' commit as one transaction.
                    newSql.AppendLine("COMMIT")

                    ' Store and terminal changes reach the database together, or, through
                    ' XACT_ABORT, not at all.
                    Dim cmdNew = New SmartSQLClientCommand(newSql.ToString())
                    cmdNew.ExecuteNonQueryCommand()

                Catch ex As Exception
                    ' The partial script is sent with ROLLBACK so the open transaction is closed
                    ' and the previous rows stay.
                    newSql.AppendLine("ROLLBACK")
                    Dim cmdNew = New SmartSQLClientCommand(newSql.ToString())
                    cmdNew.ExecuteNonQueryCommand()
                    eRscMaster.AddFmt(ex.Message)
                End Try

                ' Delete the record if there are no records
                If newTable.Rows.Count = 0 Then
                    Try
                        ' Reached only after a successful read with zero active stores. Both
                        ' tables are then emptied outside the transaction, stores first and then
                        ' terminals.
                        Dim deleteCmd As New SmartSQLClientCommand("DELETE FROM AcFinexusMerchantStore; DELETE FROM AcFinexusMerchantTerminalAs;")
                        deleteCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                    Catch ex As Exception
                        eRscMaster.AddFmt(ex.Message)
                    End Try
                End If
            End If
        End If

        ' Writes the last End entry of the run, listing every error from SynchronizeData and all
        ' three helpers.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog($"End", $"{"Payment Type Download"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub
End Class
