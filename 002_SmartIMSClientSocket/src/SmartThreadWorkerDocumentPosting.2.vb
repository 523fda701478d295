Imports System.Data
Imports System.Data.SqlClient
Imports SmartAccLibrary
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports System.ComponentModel
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract.Server
Imports RemObjects.SDK
Imports RemObjects.DataAbstract


Public Class SmartThreadWorkerDocumentPosting
    ''' <summary>
    ''' Shared single instance created on the first call to Instance; ResetInstance discards it and
    ''' builds a fresh one, so code holding the old reference keeps a separate object with its own
    ''' busy flag.
    ''' </summary>
    Private Shared FInstance As SmartThreadWorkerDocumentPosting
    Private MyWorker As BackgroundWorker
    ''' <summary>
    ''' Busy flag: True means no posting run is active. It is set False before a run starts and back
    ''' to True in WorkerDoWork's Finally and again in WorkerCompleted, so it clears even when the
    ''' run throws.
    ''' </summary>
    Public FIsMyWorkerWorkDone As Boolean

    Public ReadOnly Property IsMyWorkerWorkDone As Boolean
        Get
            Return FIsMyWorkerWorkDone
        End Get
    End Property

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
    ''' Returns a new instance every time, since the field is cleared first; the return type is
    ''' Object, so callers must cast to use it.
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

    ''' <summary>
    ''' Starts a background posting run only when the busy flag is True; a call made while a run is
    ''' active does nothing, so runs never overlap through this method.
    ''' </summary>
    Public Sub DoDocumentPosting()
        If FIsMyWorkerWorkDone = True Then
            Dim vErrMsgList As New SmartAccErrMsgList

            Dim vTotalNoOfPending As Integer = 0
            Dim vSelectSQL As SmartCommand
            Dim vDataTable As DataTable

            vSelectSQL = New SmartCommand("EXEC dbo.pfDocumentPendingPostingIsInProcess ")
            vTotalNoOfPending = vSelectSQL.ExecuteDataTable(vErrMsgList).Rows.Count

            ' A new BackgroundWorker is built for each run with its handlers attached, so no
            ' handler is added twice to one worker.
            MyWorker = New BackgroundWorker
            MyWorker.WorkerReportsProgress = True
            MyWorker.WorkerSupportsCancellation = True
            AddHandler MyWorker.DoWork, AddressOf WorkerDoWork
            AddHandler MyWorker.ProgressChanged, AddressOf WorkerProgressChanged
            AddHandler MyWorker.RunWorkerCompleted, AddressOf WorkerCompleted

            ' The flag is cleared before RunWorkerAsync so a second call arriving before DoWork
            ' starts is already rejected.
            FIsMyWorkerWorkDone = False
            MyWorker.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Runs two passes over the pending-document list: first posting stock for Cash Sales documents
    ''' whose IsPostStock is N, then posting auto-BOM stock for those whose IsPostStockAutoBOM is N.
    ''' Each pass proceeds only when the in-process check returns no rows.
    ''' </summary>
    Private Sub WorkerDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        FIsMyWorkerWorkDone = False
        Try
            Dim vLog As String = String.Empty
            Dim vErrMsgList As New SmartAccErrMsgList
            Dim vTotalNoOfPending As Integer = 0
            Dim vExecSQL As SmartCommand
            Dim vSelectSQL As SmartCommand
            Dim vPendingSQL As SmartCommand
            Dim vDataTable As DataTable

            '1. Cash Sales with stock not yet posted
            vSelectSQL = New SmartCommand("EXEC dbo.pfDocumentPendingPostingIsInProcess ")
            vTotalNoOfPending = vSelectSQL.ExecuteDataTable(vErrMsgList).Rows.Count

            If vTotalNoOfPending <= 0 Then
                vPendingSQL = New SmartCommand("EXEC pfDocumentPendingPostingSelect")
                vDataTable = vPendingSQL.ExecuteDataTable(vErrMsgList)
                ' A list of more than 200 pending rows skips this pass entirely, e.g. 201 rows
                ' posts nothing, while 0 rows leaves the loop with nothing to do.
                If vDataTable.Rows.Count <= 200 Then
                    For Each vDataRow As DataRow In vDataTable.Rows
                        Application.DoEvents()

                        ' And evaluates both sides, so both columns must exist in every row. Any
                        ' exception ends the whole run, is logged, and the busy flag is still
                        ' cleared.
                        If vDataRow.Item("DocumentType").ToString = "Cash Sales" And vDataRow.Item("IsPostStock").ToString = "N" Then
                            vExecSQL = New SmartCommand("Exec dbo.pfDocumentThreadPostingCusCashSalesStock @DocumentNo#s, @SyncUserID#s")
                            vExecSQL.SetParameter("DocumentNo", vDataRow.Item("DocumentNo").ToString)
                            ' SyncUserID records which client socket did the posting: the text
                            ' Client Socket: followed by the embedded database's socket ID.
                            vExecSQL.SetParameter("SyncUserID", String.Format("Client Socket: {0}", SmartClientEmbeddedDB.Instance().AcClientSocketID))
                            vExecSQL.ExecuteNonQueryCommand(vErrMsgList)
                        End If
                    Next
                End If
            End If

            '2. Cash Sales with auto BOM stock not yet posted
            Dim vCheckSQL As New SmartCommand("EXEC dbo.pfDocumentPendingPostingIsInProcess ")
            vTotalNoOfPending = vSelectSQL.ExecuteDataTable(vErrMsgList).Rows.Count

            If vTotalNoOfPending <= 0 Then
                ' The list is fetched again, so documents posted in the first pass can show
                ' updated flags before the auto-BOM check.
                vPendingSQL = New SmartCommand("EXEC pfDocumentPendingPostingSelect")
                vDataTable = vPendingSQL.ExecuteDataTable(vErrMsgList)
                If vDataTable.Rows.Count <= 200 Then
                    For Each vDataRow As DataRow In vDataTable.Rows
                        Application.DoEvents()

                        If vDataRow.Item("DocumentType").ToString = "Cash Sales" And vDataRow.Item("IsPostStockAutoBOM").ToString = "N" Then
                            vExecSQL = New SmartCommand("Exec dbo.pfDocumentThreadPostingCusCashSalesStockAutoBOM @DocumentNo#s, @SyncUserID#s")
                            vExecSQL.SetParameter("DocumentNo", vDataRow.Item("DocumentNo").ToString)
                            vExecSQL.SetParameter("SyncUserID", String.Format("Client Socket: {0}", SmartClientEmbeddedDB.Instance().AcClientSocketID))
                            vExecSQL.ExecuteNonQueryCommand(vErrMsgList)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The exception's full text, stack trace included, is logged under the
            ' DoDocumentPosting label; nothing is rethrown, so the worker reports normal
            ' completion.
            SmartFileLogger.Instance.WriteToLog(String.Format("Document posting failed.{0}{1}", vbCrLf, ex.ToString), "DoDocumentPosting", "", "")
        Finally
            FIsMyWorkerWorkDone = True
        End Try
    End Sub

    Private Sub WorkerProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
    End Sub

    Private Sub WorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        FIsMyWorkerWorkDone = True
    End Sub
End Class
