Partial Public Class cli40040DownloadUpload
    Inherits smartScreenBase


    ''' <summary>
    ''' Switches every sync panel and both process-all buttons on or off together. False disables
    ''' them and also sets each panel's ProcessNextRunTime to the same far-future date. True only
    ''' enables them. ProcessNextRunTime is never written on that path, so a panel switched off here
    ''' keeps the far-future date until other code assigns a new one. Setting True also forces each
    ''' listed button and text box on, whatever state the panel had given them itself.
    ''' </summary>
    Private Sub DoSyncControlSetEnabled(ByVal paramEnabled As Boolean)
        ' vDtNextRunTime is a local that is assigned once, before the first panel. Every panel
        ' disabled in one call therefore gets an equal ProcessNextRunTime, and two panels parked
        ' by the same call compare equal on that property.
        Dim vDtNextRunTime As Date
        ' One value serves every panel. Date is a structure, so each assignment below stores its
        ' own copy. 1 January 3000 pushes the next run far beyond the current time, which keeps a
        ' panel's schedule parked while it is off.
        vDtNextRunTime = New DateTime(3000, 1, 1)

        ' These two are switched before any panel. The DoEvents calls below pump the message
        ' queue, and a disabled button raises no Click, so neither process-all run can start while
        ' the panels are only partly switched.
        Me.btnProcessAllUpdates.Enabled = paramEnabled
        ' The two process-all buttons are the only controls set directly on the form. Every later
        ' assignment goes to a panel reached through its field, or to a child of that panel.
        Me.btnProcessAllUpload.Enabled = paramEnabled
        ' DoEvents lets the form repaint and handle queued messages between panels. Any handler
        ' that runs at these points sees some panels already switched and others not yet, so code
        ' reached from such a handler must not assume all panels share one state.
        Application.DoEvents()

        ' Download panels have these controls: the panel itself, the full-download and update
        ' buttons, the process-state button and the auto-run interval box. The child controls are
        ' set as well as the panel, so each holds the same value on its own once the panel is
        ' enabled again.
        With myCli90010SyncDiscountType
            ' In each With block the panel's Enabled is set first and its children after it, with
            ' no DoEvents in between. Queued messages are handled only after the panel and every
            ' child listed in its block hold paramEnabled. EnabledChanged events that the controls
            ' raise themselves can still run partway through a block.
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            ' btnProcessState appears in every block, whatever the panel's kind. It is the one
            ' button that all 43 panels switch in step with the two process-all buttons.
            .btnProcessState.Enabled = paramEnabled
            ' The interval box is switched with the buttons, so the auto-run interval cannot be
            ' edited while the panel is off.
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            ' The date is written on each False call, not just the first. Disabling a panel that
            ' is already off stores the same year-3000 value again.
            If paramEnabled = False Then
                ' Apart from Enabled flags, ProcessNextRunTime is the only panel value written
                ' here. The method reads no panel property, so its result does not depend on any
                ' panel's current state.
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        ' One DoEvents follows each of the 43 panels and one more follows the two buttons, so a
        ' single call pumps the queue 44 times. If a handler reached through one of them calls
        ' this method again, the nested call runs all 43 blocks before the outer call resumes.
        ' Example: an outer False call pauses after myCli90030SyncCashCountType and a nested True
        ' call runs. When the outer call finishes, the first three panels and both process-all
        ' buttons are enabled and the other 40 panels are disabled.
        Application.DoEvents()

        With myCli90020SyncPaymentType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' Nothing loops over the panels. Each has its own block and its own DoEvents. A new panel
        ' needs a block listing the controls of its kind. Without one it keeps whatever state it
        ' had, and its ProcessNextRunTime is never parked here.
        With myCli90030SyncCashCountType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' With evaluates its field once. If myCli90040SyncDiscountReason or any other panel field
        ' were Nothing, the first member access would throw NullReferenceException and the method
        ' would stop there, with earlier panels switched and later ones not. Every panel field
        ' must refer to a created panel before this runs.
        With myCli90040SyncDiscountReason
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' Synchronize panels have a single btnSynchronize in place of the download and update
        ' buttons. The rest of the block is the same as for a download panel.
        With myCli90050SyncDRATAZONews
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' Panels of all kinds are mixed through the method. A block's kind comes from the buttons
        ' its panel declares, not from where the block sits. myCli90060SyncPOSMenu follows a
        ' synchronize panel yet lists btnDownloadAll and btnUpdate.
        With myCli90060SyncPOSMenu
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90070SyncStock
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90080SyncPOSModifier ends the first run of download and synchronize panels, and
        ' upload panels follow. A handler that runs at the next DoEvents sees every panel from
        ' myCli90010SyncDiscountType to here already switched.
        With myCli90080SyncPOSModifier
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' Upload panels have btnUpload, the process-state button and the interval box. Their next
        ' run is parked the same way as for download panels.
        With myCli90130SyncTimeAttendance
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' The blocks do not follow the numbers in the field names. myCli90150SyncCashCount runs
        ' before myCli90140SyncCashSales, and myCli90090SyncPromotion comes after
        ' myCli90170SyncStaffMeal. Reordering blocks changes only which panels are already
        ' switched when each DoEvents lets a handler run.
        With myCli90150SyncCashCount
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90140SyncCashSales
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90170SyncStaffMeal
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90090SyncPromotion
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90160SyncCashInOut
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90120SyncStockImage sits among the upload panels but is a download panel, so its
        ' block lists btnDownloadAll and btnUpdate rather than btnUpload. Copying a neighbouring
        ' upload block here would name a button of the wrong kind.
        With myCli90120SyncStockImage
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90100SyncPOSUser is the second of five synchronize panels.
        ' myCli90050SyncDRATAZONews comes before it, and myCli90240SyncINCardSetting,
        ' myCli90250SyncMIFARESetting and myCli90260SyncShoppe2GoStore come later. Only these five
        ' list btnSynchronize.
        With myCli90100SyncPOSUser
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90110SyncMember
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' From here kinds alternate block by block. myCli90180SyncGHLCardType and
        ' myCli90200SyncVoucher are download panels on either side of an upload panel, so check
        ' each panel's kind before editing its block.
        With myCli90180SyncGHLCardType
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90190SyncConfirmSales is an upload panel. Upload blocks, 14 in all, list btnUpload
        ' as their only action button besides btnProcessState.
        With myCli90190SyncConfirmSales
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90200SyncVoucher
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' This panel has btnDownloadAll but no btnUpdate, and myCli90290SyncPOSReportFormat is the
        ' same. Each block may list only the buttons its panel declares, so a copied block has to
        ' be trimmed to match.
        With myCli90210SyncClientSocketScript
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90220SyncPOSConfiguration, like myCli90230SyncSalesman after it, is an upload panel
        ' placed among download and synchronize panels, so its block follows the upload pattern.
        With myCli90220SyncPOSConfiguration
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90230SyncSalesman
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90240SyncINCardSetting
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90250SyncMIFARESetting
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90260SyncShoppe2GoStore
            .Enabled = paramEnabled
            .btnSynchronize.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90290SyncPOSReportFormat runs before myCli90280SyncPOSSetting, again out of numeric
        ' order. Like myCli90210SyncClientSocketScript, it lists btnDownloadAll alone. These two
        ' are the only panels switched with a single download button and no btnUpdate.
        With myCli90290SyncPOSReportFormat
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90280SyncPOSSetting
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' From here to myCli90370SyncPOSReceiptEmail every block is a full download panel. Each
        ' switches five controls: the panel, btnDownloadAll, btnUpdate, btnProcessState and
        ' txtSyncAutoRunInMinute.
        With myCli90300SyncSurvey
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90310SyncReferral
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90330SyncLalamove
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90340SyncRazerEWallet
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90350SyncRazerInvoice
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90360SyncRazerRMS
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90370SyncPOSReceiptEmail
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90380SyncPOSLogCreditCard and myCli90390SyncPOSLogRazerRMS are upload panels. Each
        ' switches four controls: the panel, btnUpload, btnProcessState and
        ' txtSyncAutoRunInMinute.
        With myCli90380SyncPOSLogCreditCard
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90390SyncPOSLogRazerRMS
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90400SyncINCardCouponBatch
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' Across all kinds there are 43 panels: 22 full download panels, 2 with btnDownloadAll
        ' alone, 5 synchronize panels and 14 upload panels. A change to the controls of one kind
        ' must be repeated in every block of that kind.
        With myCli90410SyncAcTax
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90420SyncPOSTerminalShift
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90430SyncXilnexSetting
            .Enabled = paramEnabled
            .btnDownloadAll.Enabled = paramEnabled
            .btnUpdate.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        ' myCli90440SyncPOSDataBackup and myCli90450SyncXilnexSalesSubmit close the method as
        ' upload panels. The two blocks named after Xilnex are of different kinds:
        ' myCli90430SyncXilnexSetting above is a download panel.
        With myCli90440SyncPOSDataBackup
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        Application.DoEvents()

        With myCli90450SyncXilnexSalesSubmit
            ' When this last block ends, every control listed in the method holds paramEnabled.
            ' The exception is a nested call made during an earlier DoEvents, which can change
            ' panels this call had already passed, as in the example after the first panel.
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = vDtNextRunTime
            End If
        End With
        ' This last DoEvents lets the final panel repaint before control returns to the caller.
        Application.DoEvents()
    End Sub

End Class
