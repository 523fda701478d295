' Looks up the general ledger sales and sales-return account numbers for a stock item and unit of
' measure, and keeps each answer in an in-memory DataTable so repeated lookups skip the database.
' DoBuildAccountTable must run first, because it creates the tables that DoAddAccountStock fills
' and both find functions query. On a cache miss, a find function calls the stored procedure
' pfGetStockGLPostingAccount, caches both accounts from its first row, and returns the one it
' needs.
Imports SmartAccLibrary

Partial Public Class SyncCashSales
    Inherits SmartSync

    Private RecordProcessDate As Date

    Public Sub New(DownloadAll As Boolean)
        MyBase.New()
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Creates new tables each call, so calling it again drops every cached account. Every column
    ''' is a string, so account numbers are matched and returned as text.
    ''' </summary>
    Private Sub DoBuildAccountTable()
        FAccountStock = New DataTable()
        Dim colAcStockID As New DataColumn("AcStockID", GetType(String))
        Dim colAcStockUOMID As New DataColumn("AcStockUOMID", GetType(String))
        Dim colAccountNoSales As New DataColumn("AccountNoSales", GetType(String))
        Dim colAccountNoSalesReturn As New DataColumn("AccountNoSalesReturn", GetType(String))
        With FAccountStock.Columns
            .Add(colAcStockID)
            .Add(colAcStockUOMID)
            .Add(colAccountNoSales)
            .Add(colAccountNoSalesReturn)
        End With

        ' Pairs a payment code with its account, using the same string-only layout as the stock
        ' table.
        FAccountPayment = New DataTable()
        Dim colAcPaymentCode As New DataColumn("AcPaymentCode", GetType(String))
        Dim colAccountPayment As New DataColumn("AccountPayment", GetType(String))
        With FAccountPayment.Columns
            .Add(colAcPaymentCode)
            .Add(colAccountPayment)
        End With
    End Sub

    ''' <summary>
    ''' Does not check for an existing key. The find functions call it only after a Select miss, so
    ''' each stock and unit pair is normally added once.
    ''' </summary>
    Private Sub DoAddAccountStock(paramAcStockID As String, paramAcStockUOMID As String, paramAccountNoSales As String, paramAccountNoSalesReturn As String)
        Dim slAccount As DataRow = FAccountStock.NewRow()
        slAccount("AcStockID") = paramAcStockID
        slAccount("AcStockUOMID") = paramAcStockUOMID
        slAccount("AccountNoSales") = paramAccountNoSales
        slAccount("AccountNoSalesReturn") = paramAccountNoSalesReturn
        FAccountStock.Rows.Add(slAccount)
        ' Marks the new row unchanged, so the table holds only committed cache rows with no
        ' pending edits.
        FAccountStock.AcceptChanges()
    End Sub

    Private Function DoFindStockAccountNoSales(paramAcStockID As String, paramAcStockUOMID As String, paramAcCompanyID As String) As String
        Dim Result As String = String.Empty

        ' The filter uses the same parameter syntax as database commands. Its generated script
        ' becomes the DataTable.Select expression.
        Dim lcSelect As New SmartCommand("AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s")
        lcSelect.SetParameter("AcStockID", paramAcStockID)
        lcSelect.SetParameter("AcStockUOMID", paramAcStockUOMID)

        Dim rows() As System.Data.DataRow = FAccountStock.Select(lcSelect.GenerateScript(False))

        If rows.Length > 0 Then
            ' Only the first match is used if duplicates exist.
            Result = rows(0)("AccountNoSales").ToString()
        Else
            Dim ErrorList As New SmartAccErrMsgList
            Dim lcCommand As New SmartCommand("EXEC dbo.pfGetStockGLPostingAccount @AcCompanyID#s, @AcStockID#s, @AcStockUOMID#s")
            lcCommand.SetParameter("AcCompanyID", paramAcCompanyID)
            lcCommand.SetParameter("AcStockID", paramAcStockID)
            lcCommand.SetParameter("AcStockUOMID", paramAcStockUOMID)

            Dim lcTable As DataTable = lcCommand.ExecuteDataTable(ErrorList)
            ' A null table or any reported error stops processing with an exception, rather than
            ' returning an empty account.
            If lcTable Is Nothing OrElse ErrorList.Count > 0 Then
                Throw New ApplicationException("Unable to get the sales account for stock " & paramAcStockID & ".")
            End If
            ' An empty result is not an error. Nothing is cached and an empty string is returned,
            ' so the next call for the same pair queries the database again.
            If lcTable.Rows.Count > 0 Then
                Dim lcRow As DataRow = lcTable.Rows(0)

                ' Both accounts are cached under the IDs the procedure returned, so a later
                ' sales-return lookup for the same pair hits the cache.
                DoAddAccountStock(lcRow("AcStockID").ToString(), lcRow("AcStockUOMID").ToString(), lcRow("AccountNoSales").ToString(), lcRow("AccountNoSalesReturn").ToString())
                Result = lcRow("AccountNoSales").ToString()
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Mirrors DoFindStockAccountNoSales but reads AccountNoSalesReturn. A cache row added by
    ''' either function serves both.
    ''' </summary>
    Private Function DoFindStockAccountNoSalesReturn(paramAcStockID As String, paramAcStockUOMID As String, paramAcCompanyID As String) As String
        Dim Result As String = String.Empty

        Dim lcSelect As New SmartCommand("AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s")
        lcSelect.SetParameter("AcStockID", paramAcStockID)
        lcSelect.SetParameter("AcStockUOMID", paramAcStockUOMID)

        Dim rows() As System.Data.DataRow = FAccountStock.Select(lcSelect.GenerateScript(False))

        If rows.Length > 0 Then
            Result = rows(0)("AccountNoSalesReturn").ToString()
        Else
            Dim ErrorList As New SmartAccErrMsgList
            Dim lcCommand As New SmartCommand("EXEC dbo.pfGetStockGLPostingAccount @AcCompanyID#s, @AcStockID#s, @AcStockUOMID#s")
            lcCommand.SetParameter("AcCompanyID", paramAcCompanyID)
            lcCommand.SetParameter("AcStockID", paramAcStockID)
            lcCommand.SetParameter("AcStockUOMID", paramAcStockUOMID)

            Dim lcTable As DataTable = lcCommand.ExecuteDataTable(ErrorList)
            If lcTable Is Nothing OrElse ErrorList.Count > 0 Then
                Throw New ApplicationException("Unable to get the sales return account for stock " & paramAcStockID & ".")
            End If
            If lcTable.Rows.Count > 0 Then
                Dim lcRow As DataRow = lcTable.Rows(0)

                DoAddAccountStock(lcRow("AcStockID").ToString(), lcRow("AcStockUOMID").ToString(), lcRow("AccountNoSales").ToString(), lcRow("AccountNoSalesReturn").ToString())
                Result = lcRow("AccountNoSalesReturn").ToString()
            End If
        End If
        Return Result
    End Function
End Class
