' Runs pending document posting on a background thread through one shared instance.
' DoDocumentPosting starts a BackgroundWorker only while the done flag is set, and clears the flag
' first so overlapping calls are ignored until the worker finishes. The worker makes two passes.
' Each pass first asks the in-process procedure whether posting is already under way and is
' skipped if any row comes back. Otherwise it reads the pending documents and posts them one
' command per document: cash sales stock in the first pass, cash sales auto-BOM stock in the
' second. The flag is restored in the worker's Finally block and again when the completion event
' fires.
Imports System.ComponentModel


Public Class SmartThreadWorkerDocumentPosting
    Private Shared FInstance As SmartThreadWorkerDocumentPosting
    Private MyWorker As BackgroundWorker
    ''' <summary>
    ''' This public field is read and written from both the caller's thread and the worker thread.
    ''' True means no worker is running.
    ''' </summary>
    Public FIsMyWorkerWorkDone As Boolean

    ReadOnly Property IsMyWorkerWorkDone As Boolean
        Get
            Return FIsMyWorkerWorkDone
        End Get
    End Property

    ''' <summary>
    ''' Protected so that callers obtain the object through Instance. A new instance starts in the
    ''' idle state.
    ''' </summary>
    Protected Sub New()
        FIsMyWorkerWorkDone = True
    End Sub

    Public Shared Function Instance() As SmartThreadWorkerDocumentPosting
        If FInstance Is Nothing Then
            FInstance = New SmartThreadWorkerDocumentPosting
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' Drops the current instance and always returns a fresh one, typed as Object, with the done
    ''' flag set to True.
    ''' </summary>
    Public Shared Function ResetInstance() As Object
        If FInstance IsNot Nothing Then
            FInstance = Nothing
        End If
        If FInstance Is Nothing Then
            FInstance = New SmartThreadWorkerDocumentPosting
        End If
        Return FInstance
    End Function

    Sub DoDocumentPosting()

        ' For example, a second call made while a run is active sees False and returns without
        ' starting another worker.
        If FIsMyWorkerWorkDone Then

            Dim mResultList As SmartAccErrMsgList
            Dim mIsProcessRunning As Boolean
            Dim mSmartCommand As SmartCommand

            mResultList = New SmartAccErrMsgList
            mSmartCommand = New SmartCommand("EXEC dbo.pfDocumentPendingPostingIsInProcess ")
            mIsProcessRunning = (mSmartCommand.ExecuteDataTable(mResultList).Rows.Count > 0)

            MyWorker = New BackgroundWorker
            MyWorker.WorkerReportsProgress = True
            MyWorker.WorkerSupportsCancellation = True
            AddHandler MyWorker.DoWork, AddressOf WorkerDoWork
            AddHandler MyWorker.ProgressChanged, AddressOf WorkerProgressChanged
            AddHandler MyWorker.RunWorkerCompleted, AddressOf WorkerCompleted
            ' Cleared before RunWorkerAsync so the guard already holds before the worker thread
            ' begins.
            FIsMyWorkerWorkDone = False
            MyWorker.RunWorkerAsync()

        End If

    End Sub

    Private Sub WorkerDoWork(sender As Object, e As DoWorkEventArgs)
        FIsMyWorkerWorkDone = False

        Try

            Dim mMySqlStr As String = String.Empty
            Dim mResult As SmartAccErrMsgList

            Dim mIsProcessRunning As Boolean
            Dim mSmartCommand As SmartCommand
            Dim mSelectSmartCommand As SmartCommand
            Dim mRecheckSmartCommand As SmartCommand

            mResult = New SmartAccErrMsgList
            mSmartCommand = New SmartCommand("EXEC dbo.pfDocumentPendingPostingIsInProcess ")
            mIsProcessRunning = (mSmartCommand.ExecuteDataTable(mResult).Rows.Count > 0)

            If Not mIsProcessRunning Then

                Dim mTargetTable As DataTable

                mSelectSmartCommand = New SmartCommand("EXEC pfDocumentPendingPostingSelect")
                mTargetTable = mSelectSmartCommand.ExecuteDataTable(mResult)

                ' A pending list of more than 200 rows is skipped entirely for this pass. So 201
                ' pending documents post nothing here, while 200 are all posted.
                If mTargetTable.Rows.Count <= 200 Then
                    For Each mTargetRow As DataRow In mTargetTable.Rows
                        Application.DoEvents()
                        ' And evaluates both sides, so every row must have both the DocumentType
                        ' and IsPostStock columns. Only "Cash Sales" rows marked "N" are posted.
                        If (mTargetRow("DocumentType").ToString = "Cash Sales") And (mTargetRow("IsPostStock").ToString = "N") Then
                            Dim mTargetSmartCommand As SmartCommand
                            mTargetSmartCommand = New SmartCommand("Exec dbo.pfDocumentThreadPostingCusCashSalesStock @DocumentNo#s, @SyncUserID#s")
                            mTargetSmartCommand.SetParameter("DocumentNo", mTargetRow("DocumentNo").ToString)
                            ' Records which client socket did the posting, built from the embedded
                            ' DB's socket ID.
                            mTargetSmartCommand.SetParameter("SyncUserID", String.Format("Client Socket: {0}", SmartClientEmbeddedDB.Instance.AcClientSocketID))
                            mTargetSmartCommand.ExecuteNonQueryCommand(mResult)
                        End If
                    Next
                End If

            End If

            mRecheckSmartCommand = New SmartCommand("EXEC dbo.pfDocumentPendingPostingIsInProcess ")
            mIsProcessRunning = (mSmartCommand.ExecuteDataTable(mResult).Rows.Count > 0)

            ' The second pass repeats the same check and selection. It tests IsPostStockAutoBOM
            ' instead and calls the auto-BOM posting procedure.
            If Not mIsProcessRunning Then
                Dim mTargetTable As DataTable

                mSelectSmartCommand = New SmartCommand("EXEC pfDocumentPendingPostingSelect")
                mTargetTable = mSelectSmartCommand.ExecuteDataTable(mResult)

                If mTargetTable.Rows.Count <= 200 Then
                    For Each mTargetRow As DataRow In mTargetTable.Rows
                        Application.DoEvents()
                        If (mTargetRow("DocumentType").ToString = "Cash Sales") And (mTargetRow("IsPostStockAutoBOM").ToString = "N") Then
                            Dim mTargetSmartCommand As SmartCommand
                            mTargetSmartCommand = New SmartCommand("Exec dbo.pfDocumentThreadPostingCusCashSalesStockAutoBOM @DocumentNo#s, @SyncUserID#s")
                            mTargetSmartCommand.SetParameter("DocumentNo", mTargetRow("DocumentNo").ToString)
                            mTargetSmartCommand.SetParameter("SyncUserID", String.Format("Client Socket: {0}", SmartClientEmbeddedDB.Instance.AcClientSocketID))
                            mTargetSmartCommand.ExecuteNonQueryCommand(mResult)
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            ' Any exception ends the remaining work of both passes. It is logged with its full
            ' text, including the stack trace.
            SmartFileLogger.Instance.WriteToLog(String.Format("Document posting failed.{0}{1}", vbCrLf, ex.ToString), "DoDocumentPosting", "", "")

        Finally
            ' Runs on both success and failure, so a later DoDocumentPosting call can start a new
            ' worker.
            FIsMyWorkerWorkDone = True

        End Try

    End Sub

    Private Sub WorkerProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
    End Sub

    Private Sub WorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Sets the flag again when the worker's completion event is raised.
        FIsMyWorkerWorkDone = True
    End Sub

End Class
