' Runs the stock synchronization for this client, and refreshes tax data first on every run. When
' StartProcess runs, DoSyncJob calls DownloadAcTax, which syncs AcTax and writes its own success
' or failure row through a stored procedure. Only then does it build a SyncStock that reports into
' the form's progress bar, status label and ProcessLog. A run can start from the update and
' download-all buttons, from a one-second timer set up at load, or from a watched command folder
' when a .syn file appears there.
Imports System.IO

Public Class cli90070SyncStock


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Stock.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' The tax download comes before the stock sync each time DoSyncJob runs, whatever
        ' triggered it.
        Call DownloadAcTax()

        ' The form itself is passed in with the download-all flag. The batch and sync IDs are
        ' copied across before SynchronizeData so that the stock run carries this task's identity.
        Dim lMySyncStock As New SyncStock(Me.ProcessIsDownloadAll, Me)
        lMySyncStock.SyncProcessBatchID = Me.SyncProcessBatchID
        lMySyncStock.AcClientSocketSyncID = Me.AcClientSocketSyncID
        lMySyncStock.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Call Me.DoUpdateNow()

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Call Me.DoDownloadAllNow()
    End Sub

    Private Sub DownloadAcTax()
        ' Tax errors collect in this local list rather than in ProcessLog. They are reported only
        ' in the AcTax log row written below, unless the logging step itself throws.
        Dim lErrMsgLst As New SmartAccErrMsgList
        Dim MyProcessStartTime As DateTime

        MyProcessStartTime = Now

        Dim lMySyncAcTax As New SyncAcTax(Me.ProcessIsDownloadAll)

        lMySyncAcTax.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, lErrMsgLst)

        Try

            Dim cmd As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")

            cmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
            cmd.SetParameter("AcClientSocketSyncID", SmartSyncControl.AcClientSocketSyncIDEnum.AcTax.ToString)
            cmd.SetParameter("SyncDate", Today)
            cmd.SetParameter("SyncStartTime", MyProcessStartTime)
            ' The end time is taken after SynchronizeData returns, so the logged row covers the
            ' whole tax sync.
            cmd.SetParameter("SyncEndTime", Now)

            ' An empty error text is the only Success case. Any collected message marks the tax
            ' run as Failed and is also stored as SyncLog.
            If lErrMsgLst.Text = String.Empty Then
                cmd.SetParameter("SyncStatus", SmartSyncControl.ProcessStatusEnum.Success.ToString)
            Else
                cmd.SetParameter("SyncStatus", SmartSyncControl.ProcessStatusEnum.Failed.ToString)
            End If

            cmd.SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString)
            cmd.SetParameter("SyncLog", lErrMsgLst.Text)

            cmd.ExecuteNonQueryCommand(lErrMsgLst)
            cmd = Nothing


        Catch ex As Exception
            lErrMsgLst.Add(ex.ToString)
            ' ProcessLog is replaced by the local list here, so it holds both the tax errors and
            ' this exception.
            ProcessLog = lErrMsgLst
        End Try

    End Sub

    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' Only a file whose name ends in .syn, compared case-sensitively, starts a batch run.
        ' Other files are ignored.
        If e.Name.EndsWith(".syn") = True Then
            Call DoProcessBatchCommand()
        End If
    End Sub


    Private Sub cli90070SyncStock_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.DesignMode = False Then
            Me.FEnabledSyncThreadToken = True

            Try
                Me.FMySmartSyncFileManager = New SmartSyncFileManager("Stock")
                With Me.fsWatcherBatchCommand
                    .Path = Me.FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to start batch command watcher. Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message), "cli90070SyncStock_Load", "", "")
            End Try

            ' Elapsed fires every 1000 ms on a thread-pool thread, because no SynchronizingObject
            ' is set.
            Me.tmrMaster = New System.Timers.Timer(1000)

            Me.tmrMaster.Enabled = True
            AddHandler Me.tmrMaster.Elapsed, AddressOf Me.timer_Elapsed

        End If

    End Sub

End Class
