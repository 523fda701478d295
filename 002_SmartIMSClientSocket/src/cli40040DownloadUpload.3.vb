' Loads this client socket's sync schedule rows from the database and hands the resulting table to
' the shared dtSetting of seven sync control base classes, giving each a primary key on
' AcClientSocketSyncID. Only when all four compatibility flags on cli00000 are True are the sync
' controls enabled and every sync screen asked to load its settings, one after another. Any
' failure, whether from the query, the key setup or a LoadSetting call, ends in the single Catch.
' That Catch logs the error, shows the database connection label and queues this form to close.
Imports DevExpress.Utils

Partial Public Class cli40040DownloadUpload
    Inherits SmartIMSClientSocket.smartScreenBase





    ''' <summary>
    ''' Runs the whole setup in one pass. Callers must expect the form to close itself if anything
    ''' inside fails.
    ''' </summary>
    Private Sub InitSynchronize()

        ' Pumps pending window messages before the blocking database call, so the form can repaint
        ' first.
        Application.DoEvents()

        Try

            Dim mErrList As New SmartAccErrMsgList

            ' Reads the auto-run interval in minutes, the enabled flag and the sync row ID for
            ' every sync entry tied to this client socket.
            Dim mCmd As New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled,a.AcClientSocketSyncID FROM AcClientSocketSyncAs a WHERE a.AcClientSocketID = @AcClientSocketID#s")
            ' The socket ID comes from the text box on cli00000, so it must already be filled in
            ' before this runs.
            mCmd.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            Dim dtRes As DataTable = mCmd.ExecuteDataTable(mErrList)

            ' Query failures are reported through mErrList, not as exceptions. Throwing here sends
            ' control to the Catch below, which logs again and closes the form.
            If mErrList.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog($"Failed to load AcClientSocketSyncAs from DynaMod. {mErrList.Text}", "InitSynchronize", "", "")
                Throw New ApplicationException($"Exception Occured: {mErrList.Text}")
            End If

            ' The same query result is assigned to each sync control base class through its class
            ' name. Each class reads its schedule settings from its own dtSetting.
            SmartSyncControlBase.dtSetting = dtRes
            SmartSyncControlBaseUploadOnly.dtSetting = dtRes
            SmartSyncControlBaseMemberOnly.dtSetting = dtRes
            SmartSyncControlBaseUploadPOSTerminalShift.dtSetting = dtRes
            SmartSyncControlBaseUploadPOSDataBackup.dtSetting = dtRes
            SmartSyncControlBaseUploadXilnexSalesSubmit.dtSetting = dtRes
            SmartSyncControlBasePOSUpdate.dtSetting = dtRes
            'add PK
            If Not SmartSyncControlBase.dtSetting Is Nothing Then
                ' An empty PrimaryKey array means no key is set yet. Keying on
                ' AcClientSocketSyncID lets rows be looked up by sync ID. If the result held two
                ' rows with the same ID, setting the key would throw and fall into the Catch.
                If SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0 Then

                    SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
                End If
            End If
                ' Repeats the same null and empty-key guard for each remaining base class, so a
                ' key that is already present is left as it is.
                If Not SmartSyncControlBaseUploadOnly.dtSetting Is Nothing Then
                    If SmartSyncControlBaseUploadOnly.dtSetting.PrimaryKey.Length = 0 Then

                        SmartSyncControlBaseUploadOnly.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseUploadOnly.dtSetting.Columns("AcClientSocketSyncID")}
                    End If
                End If
                If Not SmartSyncControlBaseMemberOnly.dtSetting Is Nothing Then
                    If SmartSyncControlBaseMemberOnly.dtSetting.PrimaryKey.Length = 0 Then

                        SmartSyncControlBaseMemberOnly.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseMemberOnly.dtSetting.Columns("AcClientSocketSyncID")}
                    End If
                End If
                If Not SmartSyncControlBaseUploadPOSTerminalShift.dtSetting Is Nothing Then
                    If SmartSyncControlBaseUploadPOSTerminalShift.dtSetting.PrimaryKey.Length = 0 Then

                        SmartSyncControlBaseUploadPOSTerminalShift.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseUploadPOSTerminalShift.dtSetting.Columns("AcClientSocketSyncID")}
                    End If
                End If
                If Not SmartSyncControlBaseUploadPOSDataBackup.dtSetting Is Nothing Then
                    If SmartSyncControlBaseUploadPOSDataBackup.dtSetting.PrimaryKey.Length = 0 Then

                        SmartSyncControlBaseUploadPOSDataBackup.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseUploadPOSDataBackup.dtSetting.Columns("AcClientSocketSyncID")}
                    End If
                End If
                If Not SmartSyncControlBaseUploadXilnexSalesSubmit.dtSetting Is Nothing Then
                    If SmartSyncControlBaseUploadXilnexSalesSubmit.dtSetting.PrimaryKey.Length = 0 Then

                        SmartSyncControlBaseUploadXilnexSalesSubmit.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseUploadXilnexSalesSubmit.dtSetting.Columns("AcClientSocketSyncID")}
                    End If
                End If
                If Not SmartSyncControlBasePOSUpdate.dtSetting Is Nothing Then
                    If SmartSyncControlBasePOSUpdate.dtSetting.PrimaryKey.Length = 0 Then

                        SmartSyncControlBasePOSUpdate.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBasePOSUpdate.dtSetting.Columns("AcClientSocketSyncID")}
                    End If
                End If
            If mErrList.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog($"Failed to load AcClientSocketSyncAs from DynaMod. {mErrList.Text}", "InitSynchronize", "", "")
                Throw New ApplicationException($"Exception Occured: {mErrList.Text}")
            End If

            ' All four flags must be True, covering both directions between the client socket and
            ' DynaMod and between the client socket and POS. If any one is False, the sync
            ' controls are disabled and no screen loads its settings.
            If cli00000.bIsClientSocketCompatibleWithDynaMod = True And cli00000.bIsClientSocketCompatibleWithPOS = True And cli00000.bIsDynaModCompatibleWithClientSocket = True And cli00000.bIsPOSCompatibleWithClientSocket = True Then
                ' Sync controls are enabled before any LoadSetting runs, so every screen loads
                ' into controls that are already enabled.
                DoSyncControlSetEnabled(True)

                ' The POS update screen loads first, ahead of every other sync screen. The rest
                ' follow in this fixed order.
                myCli90270SyncPOSUpdate.LoadSetting()
                ' A DoEvents call after each LoadSetting keeps the form responsive during the long
                ' chain of loads. Window messages, including user clicks, can therefore be handled
                ' between any two loads.
                Application.DoEvents()

                myCli90010SyncDiscountType.LoadSetting()
                Application.DoEvents()
                myCli90020SyncPaymentType.LoadSetting()
                Application.DoEvents()
                myCli90030SyncCashCountType.LoadSetting()
                Application.DoEvents()
                myCli90040SyncDiscountReason.LoadSetting()
                Application.DoEvents()
                myCli90050SyncDRATAZONews.LoadSetting()
                Application.DoEvents()
                myCli90060SyncPOSMenu.LoadSetting()
                Application.DoEvents()
                myCli90070SyncStock.LoadSetting()
                Application.DoEvents()
                myCli90080SyncPOSModifier.LoadSetting()
                Application.DoEvents()

                myCli90130SyncTimeAttendance.LoadSetting()
                Application.DoEvents()

                myCli90150SyncCashCount.LoadSetting()
                Application.DoEvents()

                myCli90140SyncCashSales.LoadSetting()
                Application.DoEvents()


                myCli90170SyncStaffMeal.LoadSetting()
                Application.DoEvents()

                myCli90090SyncPromotion.LoadSetting()
                Application.DoEvents()

                myCli90160SyncCashInOut.LoadSetting()
                Application.DoEvents()

                myCli90120SyncStockImage.LoadSetting()
                Application.DoEvents()

                myCli90100SyncPOSUser.LoadSetting()
                Application.DoEvents()

                myCli90110SyncMember.LoadSetting()
                Application.DoEvents()

                myCli90180SyncGHLCardType.LoadSetting()
                Application.DoEvents()

                myCli90190SyncConfirmSales.LoadSetting()
                Application.DoEvents()

                myCli90200SyncVoucher.LoadSetting()
                Application.DoEvents()

                myCli90210SyncClientSocketScript.LoadSetting()
                Application.DoEvents()

                myCli90220SyncPOSConfiguration.LoadSetting()
                Application.DoEvents()

                myCli90230SyncSalesman.LoadSetting()
                Application.DoEvents()

                myCli90240SyncINCardSetting.LoadSetting()
                Application.DoEvents()

                myCli90250SyncMIFARESetting.LoadSetting()
                Application.DoEvents()

                myCli90260SyncShoppe2GoStore.LoadSetting()
                Application.DoEvents()

                myCli90280SyncPOSSetting.LoadSetting()
                Application.DoEvents()

                myCli90290SyncPOSReportFormat.LoadSetting()
                Application.DoEvents()

                myCli90300SyncSurvey.LoadSetting()
                Application.DoEvents()

                myCli90310SyncReferral.LoadSetting()
                Application.DoEvents()

                myCli90330SyncLalamove.LoadSetting()
                Application.DoEvents()

                myCli90340SyncRazerEWallet.LoadSetting()
                Application.DoEvents()

                myCli90350SyncRazerInvoice.LoadSetting()
                Application.DoEvents()

                myCli90360SyncRazerRMS.LoadSetting()
                Application.DoEvents()

                myCli90370SyncPOSReceiptEmail.LoadSetting()
                Application.DoEvents()

                myCli90380SyncPOSLogCreditCard.LoadSetting()
                Application.DoEvents()

                myCli90390SyncPOSLogRazerRMS.LoadSetting()
                Application.DoEvents()

                myCli90400SyncINCardCouponBatch.LoadSetting()
                Application.DoEvents()

                myCli90410SyncAcTax.LoadSetting()
                Application.DoEvents()

                myCli90420SyncPOSTerminalShift.LoadSetting()
                Application.DoEvents()

                myCli90430SyncXilnexSetting.LoadSetting()
                Application.DoEvents()

                myCli90440SyncPOSDataBackup.LoadSetting()
                Application.DoEvents()

                ' The final load in the chain. An exception from this or any earlier LoadSetting
                ' stops the chain, so the screens after it are never loaded.
                myCli90450SyncXilnexSalesSubmit.LoadSetting()
                Application.DoEvents()


            Else
                ' Leaves every sync control disabled while any compatibility check fails.
                DoSyncControlSetEnabled(False)
            End If


        Catch ex As Exception
            ' Logs the same text as the query-failure path but adds the exception message.
            ' Exceptions thrown above by mErrList checks also arrive here.
            SmartFileLogger.Instance.WriteToLog($"Failed to load AcClientSocketSyncAs from DynaMod. Exception thrown: {ex.Message}", "InitSynchronize", "", "")

            ' Shows the connection label on cli00000 so the failure is visible after this form
            ' goes away.
            cli00000.lblConnectDatabase.Visible = True
            Try
                ' BeginInvoke posts Close to the message loop rather than calling it directly, so
                ' the form closes only after this method and its caller return.
                Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.Close))
            Catch ex2 As Exception
                ' BeginInvoke can itself throw, for example when the window handle does not exist
                ' yet. That failure is only logged, so the form stays open.
                SmartFileLogger.Instance.WriteToLog($"Failed of Me.BeginInvoke(New MethodInvoker(AddressOf Close)). Exception thrown: {ex2.Message}", "InitSynchronize", "", "")


            End Try

        End Try

    End Sub


End Class
