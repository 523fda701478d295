' Runs the promotion synchronization for this client. StartProcess passes the download-all flag,
' batch ID and sync ID to a SyncStockPromotion, which reports into the progress bar, status label
' and ProcessLog. A run can start from the upload button, from a one-second timer created at load,
' or when a .syn file appears in the watched Promotion command folder.
Imports System.Threading
Imports System.IO
Imports SmartIMSClientSocket.SmartSyncControl

Public Class cli90090SyncPromotion

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Promotion.ToString
    End Sub


    Protected Overrides Sub StartProcess()

        DoSyncJob()

    End Sub


    Private Sub DoSyncJob()
        Dim lSyncStockPromotion As New SyncStockPromotion(Me.ProcessIsDownloadAll)

        lSyncStockPromotion.SyncProcessBatchID = Me.SyncProcessBatchID
        lSyncStockPromotion.AcClientSocketSyncID = Me.AcClientSocketSyncID
        lSyncStockPromotion.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)
    End Sub


    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Call DoUploadNow()
    End Sub


    Private Sub cli90090SyncPromotion_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.DesignMode = False Then
            Me.FEnabledSyncThreadToken = True

            Try
                ' If this setup throws, the error is logged and the watcher stays off, but the
                ' timer below is still created.
                Me.FMySmartSyncFileManager = New SmartSyncFileManager("Promotion")
                ' The watched path comes from the file manager built for the Promotion task, so
                ' only that task's command folder is monitored.
                With Me.fsWatcherBatchCommand
                    .Path = Me.FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As System.Exception
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to start batch command watcher. Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message), "cli90090SyncPromotion_Load", "", "")
            End Try

            ' The interval is 1000 ms, and Elapsed is raised on a thread-pool thread because no
            ' SynchronizingObject is set.
            Me.tmrMaster = New System.Timers.Timer(1000)

            Me.tmrMaster.Enabled = True
            AddHandler Me.tmrMaster.Elapsed, AddressOf Me.timer_Elapsed

        End If

    End Sub

    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' Names that do not end in .syn, compared case-sensitively, are ignored.
        If e.Name.EndsWith(".syn") = True Then
            Call DoProcessBatchCommand()
        End If
    End Sub
End Class
