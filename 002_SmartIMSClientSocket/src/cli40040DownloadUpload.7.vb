' Runs the screen that drives a set of sync controls, each held in a field named myCli followed by
' a number. When the form is first shown, it reads the sync rows for the client socket ID typed
' into cli00000. It hands that one DataTable to the shared dtSetting of four SmartSyncControl base
' classes. It then either enables the controls and has each load its settings, or disables them
' when any of the four compatibility flags on cli00000 is False. Next it writes the back-end
' integration into SysSetting and turns the per-control settings off. Buttons then pull the next
' run of listed controls forward by ten seconds or switch each control's sync thread token, and
' closing the form switches those tokens off.
Imports SmartSyncControl

''' <summary>
''' The form holds no sync logic of its own. Every operation applies the same call or property to
''' each sync control field, one after another in a fixed order. A new sync control therefore has to
''' be added by hand to each list it should take part in: the LoadSetting sequence,
''' DoSyncControlSetEnabled, the two process-all lists, SetSyncThreadTimerEnabled and
''' SetSettingEnable. The lists are not identical today, so check each one separately.
''' </summary>
Public Class cli40040DownloadUpload
    ''' <summary>
    ''' Public flag that other code can read to learn whether this screen has finished its Shown
    ''' set-up and has not yet started closing. It is False from construction. It becomes True only
    ''' as the last step of the Shown handler and goes back to False as the first step of
    ''' FormClosing.
    ''' </summary>
    Public Property IsFormOpened() As Boolean
        Get
            Return FIsFormOpened
        End Get
        Set(ByVal value As Boolean)
            FIsFormOpened = value
        End Set
    End Property
    ''' <summary>
    ''' Backing store for IsFormOpened. A Boolean field already starts as False, and the constructor
    ''' writes False again through the property.
    ''' </summary>
    Private FIsFormOpened As Boolean
    ''' <summary>
    ''' Only builds the designer controls and clears the open flag. This class does no database or
    ''' sync work until the Shown event, so a form that is created but never shown makes none of
    ''' those calls.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        IsFormOpened = False
    End Sub

    ''' <summary>
    ''' Left empty on purpose. All start-up work runs in the Shown handler instead, so the window is
    ''' already on screen while the sync rows and control settings load.
    ''' </summary>
    Private Sub cli40040DownloadUpload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Marks the database's SysSetting table with a fixed back-end integration type and the current
    ''' client socket ID. The UPDATE has no WHERE clause, so every row in SysSetting receives both
    ''' values. Any exception is logged and swallowed, so the Shown handler goes on to its next step
    ''' whether or not the update succeeded.
    ''' </summary>
    Private Sub UpdateBackEndIntegration()
        Try
            Dim SQLCmd As New SmartSQLClientCommand("Update SysSetting Set BackEndIntegrationType='DYNAMOD', AcClientSocketID=@AcClientSocketID#s ")
            ' The ID is read from cli00000 when this runs, so that text box must already hold the
            ' socket ID when the form is shown. InitSynchronize reads its query parameter from the
            ' same box.
            SQLCmd.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            SQLCmd.ExecuteNonQueryCommand()

        Catch ex As Exception
            ' Only the exception message is written, not the stack trace, and nothing is rethrown
            ' to the caller.
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update SysSetting at POS DB. {0}", ex.Message), "UpdateBackEndIntegration", "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Loads the sync schedule rows for this client socket and prepares every sync control. It runs
    ''' on the UI thread from the Shown handler. Any failure ends in the outer Catch: an error
    ''' reported by the query, or an exception from DoSyncControlSetEnabled or any LoadSetting call.
    ''' That Catch shows the connection label on cli00000 and posts a Close of this form. Nothing is
    ''' rethrown, so the Shown handler still runs its remaining steps afterwards.
    ''' </summary>
    Private Sub InitSynchronize()
        ' Lets pending window messages run, so the newly shown form is painted before the blocking
        ' query starts.
        System.Windows.Forms.Application.DoEvents()

        Try
            ' ExecuteDataTable reports failures by adding them to this list rather than by
            ' throwing. The code checks the list's Count straight after the query.
            Dim ErrMsgList As New SmartAccErrMsgList
            ' Reads the auto-run interval, the auto-run flag and the sync row ID of every sync row
            ' tied to this client socket ID. Returning zero rows adds nothing to ErrMsgList, so an
            ' empty result is not treated as a failure.
            Dim cmd As New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled,a.AcClientSocketSyncID FROM AcClientSocketSyncAs a WHERE a.AcClientSocketID = @AcClientSocketID#s")
            cmd.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            ' The query runs synchronously on the UI thread, so the form does not respond to input
            ' until it returns.
            Dim dt As DataTable = cmd.ExecuteDataTable(ErrMsgList)
            ' A reported query error is turned into an exception so that control jumps to the
            ' outer Catch, which closes the form. The text is logged here and logged again by that
            ' Catch.
            If ErrMsgList.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to load AcClientSocketSyncAs from DynaMod. {0}", ErrMsgList.Text), "InitSynchronize", "", "")
                Throw New ApplicationException(String.Format("Exception Occured: {0}", ErrMsgList.Text))
            End If

            ' All four base classes receive the same DataTable reference, so they share one table
            ' of schedule rows, and a change made through any of them is visible to the rest.
            ' dtSetting is reached through the class name, so it is a shared member: each instance
            ' of these classes sees whatever table was assigned last.
            SmartSyncControlBase.dtSetting = dt
            SmartSyncControlBaseUploadOnly.dtSetting = dt
            SmartSyncControlBaseMemberOnly.dtSetting = dt
            SmartSyncControlBasePOSUpdate.dtSetting = dt

            ' Gives the shared table a primary key on the sync row ID, so rows can be looked up by
            ' that ID, for example with Rows.Find. Because all four fields hold one table, only
            ' this first block finds an empty key and sets it. In the next three blocks
            ' PrimaryKey.Length is already 1, so they do nothing. The IsNot Nothing test covers a
            ' query that returned no table at all.
            If SmartSyncControlBase.dtSetting IsNot Nothing AndAlso SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
            End If
            If SmartSyncControlBaseUploadOnly.dtSetting IsNot Nothing AndAlso SmartSyncControlBaseUploadOnly.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBaseUploadOnly.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseUploadOnly.dtSetting.Columns("AcClientSocketSyncID")}
            End If
            If SmartSyncControlBaseMemberOnly.dtSetting IsNot Nothing AndAlso SmartSyncControlBaseMemberOnly.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBaseMemberOnly.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseMemberOnly.dtSetting.Columns("AcClientSocketSyncID")}
            End If
            If SmartSyncControlBasePOSUpdate.dtSetting IsNot Nothing AndAlso SmartSyncControlBasePOSUpdate.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBasePOSUpdate.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBasePOSUpdate.dtSetting.Columns("AcClientSocketSyncID")}
            End If

            If ErrMsgList.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to load AcClientSocketSyncAs from DynaMod. {0}", ErrMsgList.Text), "InitSynchronize", "", "")
                Throw New ApplicationException(String.Format("Exception Occured: {0}", ErrMsgList.Text))
            End If

            ' All four compatibility flags on cli00000 must be True. If any one is False, every
            ' listed control is disabled instead and none loads its settings. The And operator
            ' evaluates all four flags rather than stopping at the first False.
            If cli00000.bIsClientSocketCompatibleWithDynaMod And _
                cli00000.bIsClientSocketCompatibleWithPOS And _
                cli00000.bIsDynaModCompatibleWithClientSocket And _
                cli00000.bIsPOSCompatibleWithClientSocket Then

                ' The controls are enabled before they load, so they and their buttons are already
                ' usable while each one loads its own settings below.
                DoSyncControlSetEnabled(True)

                ' Each control loads its settings in turn on the UI thread, starting with the POS
                ' update control. The DoEvents after each call keeps the window painting and
                ' answering input through the whole sequence. Because DoEvents also processes
                ' clicks, the already-enabled buttons can be pressed before every control has
                ' finished loading.
                myCli90270SyncPOSUpdate.LoadSetting()
                System.Windows.Forms.Application.DoEvents()

                myCli90010SyncDiscountType.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90020SyncPaymentType.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90030SyncCashCountType.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90040SyncDiscountReason.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90050SyncDRATAZONews.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90060SyncPOSMenu.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90070SyncStock.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90080SyncPOSModifier.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90130SyncTimeAttendance.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90150SyncCashCount.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90140SyncCashSales.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90170SyncStaffMeal.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90090SyncPromotion.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90160SyncCashInOut.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90120SyncStockImage.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90100SyncPOSUser.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90110SyncMember.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90180SyncGHLCardType.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90190SyncConfirmSales.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90200SyncVoucher.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90210SyncClientSocketScript.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90220SyncPOSConfiguration.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90230SyncSalesman.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90240SyncINCardSetting.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90250SyncMIFARESetting.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90260SyncShoppe2GoStore.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90280SyncPOSSetting.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90290SyncPOSReportFormat.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90350SyncRazerInvoice.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90380SyncPOSLogCreditCard.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90400SyncINCardCouponBatch.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90410SyncNotice2GoStore.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90420SyncPOSEReceipt.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90430SyncRazerRMS.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90440SyncPOSLogRazerRMS.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90460SyncEInvoiceSetting.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90470SyncGrabFoodMenuBatch.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
                myCli90480SyncSysTerminalHist.LoadSetting()
                System.Windows.Forms.Application.DoEvents()
            Else
                ' Disabling also moves each listed control's next run time to the far-future date
                ' set in DoSyncControlSetEnabled.
                DoSyncControlSetEnabled(False)
            End If
        Catch ex As Exception
            ' Reached both for the query error thrown above and for any exception during enabling
            ' or loading. A failure part-way leaves the controls earlier in the sequence loaded
            ' and the later ones not loaded.
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to load AcClientSocketSyncAs from DynaMod. Exception thrown: {0}", ex.Message), "InitSynchronize", "", "")
            ' Shows the database connection label on cli00000. Apart from the log and the closing
            ' of this form, that label is the only sign of the failure.
            cli00000.lblConnectDatabase.Visible = True
            Try
                ' BeginInvoke posts Close to the message queue instead of closing at once, so
                ' Close runs after the Shown handler returns. By then the handler has already run
                ' UpdateBackEndIntegration and SetSettingEnable and set IsFormOpened to True.
                ' FormClosing then sets the flag back to False.
                Me.BeginInvoke(New MethodInvoker(AddressOf Close))
            Catch ex2 As Exception
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed of Me.BeginInvoke(New MethodInvoker(AddressOf Close)). Exception thrown: {0}", ex2.Message), "InitSynchronize", "", "")
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Switches the two process-all buttons and every sync control on the form, except the POS
    ''' update control, on or off together. For each control it sets the control's own Enabled, its
    ''' process-state button, its auto-run interval box, and whichever action buttons that control
    ''' has. Those action buttons are download-all with update, download-all alone, a single
    ''' synchronize button, or a single upload button. On disable it also moves each control's next
    ''' run time.
    ''' </summary>
    Private Sub DoSyncControlSetEnabled(ByVal paramEnabled As Boolean)
        ' Midnight on 1 January 3000, far beyond any current clock, used as the next run time of a
        ' disabled control. Enabling never writes ProcessNextRunTime, so a re-enabled control
        ' keeps whatever next run time it already had, including this date from an earlier
        ' disable.
        Dim ProcessNextRunTime As DateTime = New Date(3000, 1, 1)
        ' The process-all buttons follow the same flag, so they cannot be clicked while the
        ' controls are disabled.
        btnProcessAllUpdates.Enabled = paramEnabled
        btnProcessAllUpload.Enabled = paramEnabled
        ' A DoEvents between control blocks lets the form repaint while many control states
        ' change.
        System.Windows.Forms.Application.DoEvents()
        ' Every With block below follows this same pattern. They differ only in which action
        ' buttons the control exposes.
        With myCli90010SyncDiscountType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90020SyncPaymentType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90030SyncCashCountType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90040SyncDiscountReason
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        ' This control has a single synchronize button instead of download-all and update.
        With myCli90050SyncDRATAZONews
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90060SyncPOSMenu
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90070SyncStock
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90080SyncPOSModifier
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        ' Upload-type controls such as this one have a single upload button.
        With myCli90130SyncTimeAttendance
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90150SyncCashCount
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90140SyncCashSales
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90170SyncStaffMeal
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90090SyncPromotion
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90160SyncCashInOut
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90120SyncStockImage
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90100SyncPOSUser
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90110SyncMember
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With

        System.Windows.Forms.Application.DoEvents()
        With myCli90180SyncGHLCardType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With

        System.Windows.Forms.Application.DoEvents()
        With myCli90190SyncConfirmSales
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With

        System.Windows.Forms.Application.DoEvents()
        With myCli90200SyncVoucher
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With

        System.Windows.Forms.Application.DoEvents()
        ' This control has download-all but no update button, like the settings and batch controls
        ' further down.
        With myCli90210SyncClientSocketScript
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With

        System.Windows.Forms.Application.DoEvents()
        With myCli90220SyncPOSConfiguration
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With

        System.Windows.Forms.Application.DoEvents()
        With myCli90230SyncSalesman
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90240SyncINCardSetting
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90250SyncMIFARESetting
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90260SyncShoppe2GoStore
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()

        With myCli90280SyncPOSSetting
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90290SyncPOSReportFormat
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        With myCli90380SyncPOSLogCreditCard
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90350SyncRazerInvoice
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90400SyncINCardCouponBatch
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90410SyncNotice2GoStore
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90420SyncPOSEReceipt
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90430SyncRazerRMS
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90440SyncPOSLogRazerRMS
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90460SyncEInvoiceSetting
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90470SyncGrabFoodMenuBatch
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
        With myCli90480SyncSysTerminalHist
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled
            If paramEnabled = False Then
                .ProcessNextRunTime = ProcessNextRunTime
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Asks each control in this list for an early run. Each one that is idle and has auto-run on
    ''' gets a run that is not download-all, with the manual trigger method, set for ten seconds
    ''' from now. A control that is already running or has auto-run off is skipped with no message,
    ''' so the button does nothing visible for it. Example: a click at 14:00:00 gives every eligible
    ''' control a next run time of about 14:00:10. The Now calls are made one after another, so the
    ''' times may differ by a few milliseconds.
    ''' </summary>
    Private Sub ProcessAllUploadsNow()
        With myCli90130SyncTimeAttendance
            ' Both properties are always evaluated, since VB's And does not short-circuit. A
            ' running control keeps its current schedule untouched.
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                ' This method only sets properties and starts nothing itself. The run begins only
                ' when the control acts on this time, about ten seconds after the click.
                .ProcessNextRunTime = Now.AddSeconds(10)
                ' Together with ProcessIsDownloadAll set to False above, this marks the run as a
                ' manual run that is not a download-all.
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90150SyncCashCount
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90140SyncCashSales
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90170SyncStaffMeal
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The list is not limited to upload controls. myCli90100SyncPOSUser, myCli90110SyncMember
        ' and myCli90200SyncVoucher appear here and also in ProcessAllUpdatesNow.
        With myCli90100SyncPOSUser
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90110SyncMember
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90190SyncConfirmSales
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90200SyncVoucher
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90220SyncPOSConfiguration
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90230SyncSalesman
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90380SyncPOSLogCreditCard
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With

    End Sub

    ''' <summary>
    ''' Applies the same early-run rule as ProcessAllUploadsNow to a wider list. Several controls
    ''' are in both lists, for example myCli90130SyncTimeAttendance and myCli90230SyncSalesman.
    ''' Pressing both buttons in a row therefore resets their next run to ten seconds after the
    ''' second press, as long as the first run has not yet started. myCli90160SyncCashInOut,
    ''' myCli90280SyncPOSSetting and myCli90460SyncEInvoiceSetting are in neither list, so neither
    ''' button schedules them.
    ''' </summary>
    Private Sub ProcessAllUpdatesNow()

        With myCli90010SyncDiscountType
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90020SyncPaymentType
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90030SyncCashCountType
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90040SyncDiscountReason
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90050SyncDRATAZONews
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90060SyncPOSMenu
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90070SyncStock
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90080SyncPOSModifier
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90130SyncTimeAttendance
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90090SyncPromotion
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90120SyncStockImage
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90100SyncPOSUser
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90110SyncMember
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90180SyncGHLCardType
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90200SyncVoucher
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90210SyncClientSocketScript
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90230SyncSalesman
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90240SyncINCardSetting
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90250SyncMIFARESetting
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90260SyncShoppe2GoStore
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The POS update control is scheduled only from this list. It is not among the controls
        ' that DoSyncControlSetEnabled handles, so disabling never moves its next run time.
        With myCli90270SyncPOSUpdate
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90290SyncPOSReportFormat
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90350SyncRazerInvoice
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90400SyncINCardCouponBatch
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90410SyncNotice2GoStore
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90420SyncPOSEReceipt
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90430SyncRazerRMS
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90440SyncPOSLogRazerRMS
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90470SyncGrabFoodMenuBatch
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90480SyncSysTerminalHist
            If .ProcessIsRunning = False And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
            End If
        End With
    End Sub

    ''' <summary>
    ''' Schedules the update list, then switches the main tab control to the sync process page.
    ''' </summary>
    Private Sub btnProcessAllUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcessAllUpdates.Click
        ProcessAllUpdatesNow()
        Me.xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    ''' <summary>
    ''' Schedules the upload list, then shows the same sync process page.
    ''' </summary>
    Private Sub btnProcessAllUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcessAllUpload.Click
        ProcessAllUploadsNow()
        Me.xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    ''' <summary>
    ''' Runs the whole start-up sequence each time the form raises Shown, and never in the designer.
    ''' InitSynchronize comes first, so the controls receive the shared settings table and load
    ''' their settings before SetSettingEnable(False) turns those settings off. IsFormOpened is set
    ''' only after every step has run.
    ''' </summary>
    Private Sub cli40040DownloadUpload_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Not Me.DesignMode Then
            ' Returns normally even when loading fails. In that case a Close has been posted and
            ' runs after this handler ends.
            InitSynchronize()
            SmartFileLogger.Instance.WriteToLog("Form Load", "Download/Upload Screen", "", "")
            ' Writes SysSetting every time this sequence runs. A failure here is only logged and
            ' does not stop the steps below.
            UpdateBackEndIntegration()
            ' Reaches every sync control, including the POS update control that
            ' DoSyncControlSetEnabled leaves out.
            SetSettingEnable(False)
            ' Set last, so code reading IsFormOpened does not see True before the whole sequence
            ' has run.
            IsFormOpened = True
            SmartFileLogger.Instance.WriteToLog("Form Shown", "Download/Upload Screen", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Clears the open flag and switches off every control's sync thread token as the form closes.
    ''' The close is never cancelled here, whether it came from the user or from the Close posted by
    ''' InitSynchronize.
    ''' </summary>
    Private Sub cli40040DownloadUpload_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        IsFormOpened = False
        SetSyncThreadTimerEnabled(False)
    End Sub

    ''' <summary>
    ''' Writes one flag to EnabledSyncThreadToken on every sync control, in a fixed order. Within
    ''' this class only the enable button passes True; FormClosing and the disable button pass
    ''' False. The whole list shares one Try. If one setter throws, the controls before it are
    ''' already changed and the ones after it keep their old value. The failure is only logged,
    ''' under the same tag that SetSettingEnable uses.
    ''' </summary>
    Public Sub SetSyncThreadTimerEnabled(ByVal paramIsEnabled As Boolean)
        Try
            myCli90010SyncDiscountType.EnabledSyncThreadToken = paramIsEnabled
            myCli90020SyncPaymentType.EnabledSyncThreadToken = paramIsEnabled
            myCli90030SyncCashCountType.EnabledSyncThreadToken = paramIsEnabled
            myCli90040SyncDiscountReason.EnabledSyncThreadToken = paramIsEnabled
            myCli90050SyncDRATAZONews.EnabledSyncThreadToken = paramIsEnabled
            myCli90060SyncPOSMenu.EnabledSyncThreadToken = paramIsEnabled
            myCli90070SyncStock.EnabledSyncThreadToken = paramIsEnabled
            myCli90080SyncPOSModifier.EnabledSyncThreadToken = paramIsEnabled
            myCli90130SyncTimeAttendance.EnabledSyncThreadToken = paramIsEnabled
            myCli90150SyncCashCount.EnabledSyncThreadToken = paramIsEnabled
            myCli90140SyncCashSales.EnabledSyncThreadToken = paramIsEnabled
            myCli90170SyncStaffMeal.EnabledSyncThreadToken = paramIsEnabled
            myCli90090SyncPromotion.EnabledSyncThreadToken = paramIsEnabled
            myCli90160SyncCashInOut.EnabledSyncThreadToken = paramIsEnabled
            myCli90120SyncStockImage.EnabledSyncThreadToken = paramIsEnabled
            myCli90100SyncPOSUser.EnabledSyncThreadToken = paramIsEnabled
            myCli90110SyncMember.EnabledSyncThreadToken = paramIsEnabled
            myCli90180SyncGHLCardType.EnabledSyncThreadToken = paramIsEnabled
            myCli90190SyncConfirmSales.EnabledSyncThreadToken = paramIsEnabled
            myCli90200SyncVoucher.EnabledSyncThreadToken = paramIsEnabled
            myCli90210SyncClientSocketScript.EnabledSyncThreadToken = paramIsEnabled
            myCli90220SyncPOSConfiguration.EnabledSyncThreadToken = paramIsEnabled
            myCli90230SyncSalesman.EnabledSyncThreadToken = paramIsEnabled
            myCli90240SyncINCardSetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90250SyncMIFARESetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90260SyncShoppe2GoStore.EnabledSyncThreadToken = paramIsEnabled
            myCli90270SyncPOSUpdate.EnabledSyncThreadToken = paramIsEnabled
            myCli90280SyncPOSSetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90290SyncPOSReportFormat.EnabledSyncThreadToken = paramIsEnabled
            myCli90350SyncRazerInvoice.EnabledSyncThreadToken = paramIsEnabled
            myCli90380SyncPOSLogCreditCard.EnabledSyncThreadToken = paramIsEnabled
            myCli90400SyncINCardCouponBatch.EnabledSyncThreadToken = paramIsEnabled
            myCli90410SyncNotice2GoStore.EnabledSyncThreadToken = paramIsEnabled
            myCli90420SyncPOSEReceipt.EnabledSyncThreadToken = paramIsEnabled
            myCli90430SyncRazerRMS.EnabledSyncThreadToken = paramIsEnabled
            myCli90440SyncPOSLogRazerRMS.EnabledSyncThreadToken = paramIsEnabled
            myCli90460SyncEInvoiceSetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90470SyncGrabFoodMenuBatch.EnabledSyncThreadToken = paramIsEnabled
            myCli90480SyncSysTerminalHist.EnabledSyncThreadToken = paramIsEnabled
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed. {0}", ex.Message), "SetSettingEnable", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Passes one flag to each control's own SetSettingEnable, covering the same controls as
    ''' SetSyncThreadTimerEnabled, including the POS update control. The Shown handler calls it once
    ''' with False after set-up. As above, a throw from one control skips the rest of the list and
    ''' is only logged.
    ''' </summary>
    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        Try
            myCli90010SyncDiscountType.SetSettingEnable(IsEnable)
            myCli90020SyncPaymentType.SetSettingEnable(IsEnable)
            myCli90030SyncCashCountType.SetSettingEnable(IsEnable)
            myCli90040SyncDiscountReason.SetSettingEnable(IsEnable)
            myCli90050SyncDRATAZONews.SetSettingEnable(IsEnable)
            myCli90060SyncPOSMenu.SetSettingEnable(IsEnable)
            myCli90070SyncStock.SetSettingEnable(IsEnable)
            myCli90080SyncPOSModifier.SetSettingEnable(IsEnable)
            myCli90130SyncTimeAttendance.SetSettingEnable(IsEnable)
            myCli90150SyncCashCount.SetSettingEnable(IsEnable)
            myCli90140SyncCashSales.SetSettingEnable(IsEnable)
            myCli90170SyncStaffMeal.SetSettingEnable(IsEnable)
            myCli90090SyncPromotion.SetSettingEnable(IsEnable)
            myCli90160SyncCashInOut.SetSettingEnable(IsEnable)
            myCli90120SyncStockImage.SetSettingEnable(IsEnable)
            myCli90100SyncPOSUser.SetSettingEnable(IsEnable)
            myCli90110SyncMember.SetSettingEnable(IsEnable)
            myCli90180SyncGHLCardType.SetSettingEnable(IsEnable)
            myCli90190SyncConfirmSales.SetSettingEnable(IsEnable)
            myCli90200SyncVoucher.SetSettingEnable(IsEnable)
            myCli90210SyncClientSocketScript.SetSettingEnable(IsEnable)
            myCli90220SyncPOSConfiguration.SetSettingEnable(IsEnable)
            myCli90230SyncSalesman.SetSettingEnable(IsEnable)
            myCli90240SyncINCardSetting.SetSettingEnable(IsEnable)
            myCli90250SyncMIFARESetting.SetSettingEnable(IsEnable)
            myCli90260SyncShoppe2GoStore.SetSettingEnable(IsEnable)
            myCli90270SyncPOSUpdate.SetSettingEnable(IsEnable)
            myCli90280SyncPOSSetting.SetSettingEnable(IsEnable)
            myCli90290SyncPOSReportFormat.SetSettingEnable(IsEnable)
            myCli90350SyncRazerInvoice.SetSettingEnable(IsEnable)
            myCli90380SyncPOSLogCreditCard.SetSettingEnable(IsEnable)
            myCli90400SyncINCardCouponBatch.SetSettingEnable(IsEnable)
            myCli90410SyncNotice2GoStore.SetSettingEnable(IsEnable)
            myCli90420SyncPOSEReceipt.SetSettingEnable(IsEnable)
            myCli90430SyncRazerRMS.SetSettingEnable(IsEnable)
            myCli90440SyncPOSLogRazerRMS.SetSettingEnable(IsEnable)
            myCli90460SyncEInvoiceSetting.SetSettingEnable(IsEnable)
            myCli90470SyncGrabFoodMenuBatch.SetSettingEnable(IsEnable)
            myCli90480SyncSysTerminalHist.SetSettingEnable(IsEnable)
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed. {0}", ex.Message), "SetSettingEnable", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Switches on the sync thread token of every control, then shows the sync process page.
    ''' </summary>
    Private Sub btnTimerThreadEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTimerThreadEnable.Click
        SetSyncThreadTimerEnabled(True)
        Me.xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    ''' <summary>
    ''' Switches off the sync thread token of every control, the same step FormClosing takes, then
    ''' shows the sync process page.
    ''' </summary>
    Private Sub btnTimerThreadDisable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTimerThreadDisable.Click
        SetSyncThreadTimerEnabled(False)
        Me.xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

End Class
