Imports System.IO
Imports System.Data.SqlClient
Imports System.Collections.Specialized

''' <summary>
''' Shared file logger for the Grab MART and Grab FOOD sync threads.
''' Writes one plainly-readable log file per brand under
''' [appdir]\requestlogs\[grabmart|grabfood]\[YYYY-MM]\yyyy-MM-dd-[brand]-sync.log
''' (e.g. .\requestlogs\grabmart\2026-05\2026-05-17-grabmart-sync.log).
''' The logs are the long-term record, so a backlog - accepted but failing orders -
''' can be diagnosed after the fact. Nothing here ever throws; a logging failure
''' must never disturb the sync.
''' Also shared by both threads: a descriptive Order Id builder and the
''' before/after POS state snapshot used around every status write.
''' </summary>
Public NotInheritable Class GrabSyncLogger

    ''' <summary>Log-folder names for each brand (the [brand] segment).</summary>
    Public Const BrandGrabMart As String = "GrabMart"
    Public Const BrandGrabFood As String = "GrabFood"

    ''' <summary>
    ''' Number of days of log files kept; older files are deleted when the log
    ''' folder is first written to each day.
    ''' </summary>
    Public Const RetentionDays As Integer = 15

    ''' <summary>
    ''' Sync-failure messages can be enormous. Keep the logged text readable and
    ''' insert-safe.
    ''' </summary>
    Private Const MaxErrorLength As Integer = 1000

    ''' <summary>
    ''' One lock covers both brands, so MART and FOOD writes wait on each other even for different
    ''' files. It also guards _lastPurgeDate, which is a plain Dictionary.
    ''' </summary>
    Private Shared ReadOnly _sync As New Object
    Private Shared ReadOnly _lastPurgeDate As New System.Collections.Generic.Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

#Region " File logging "

    Private Shared Function BrandDirectory(ByVal brand As String) As String
        Return Path.Combine(My.Application.Info.DirectoryPath, "requestlogs", brand)
    End Function

    ''' <summary>Append one line to today's  [brand]\[YYYY-MM]\yyyy-MM-dd-[brand]-sync.log file.</summary>
    ''' <remarks>
    ''' Never throws - a logging failure must never disturb the sync thread.
    ''' Concurrent calls (the MART and FOOD threads run in parallel) are serialized
    ''' by a shared lock. Old log files are purged once per brand per day, before
    ''' the day's first write.
    ''' </remarks>
    Public Shared Sub Log(ByVal brand As String, ByVal runId As String, ByVal message As String)
        Try
            ' This single timestamp sets the line time, month folder, file name and purge day, so
            ' a write near midnight cannot split across two days.
            Dim n As DateTime = DateTime.Now
            Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}{3}", n, If(String.IsNullOrEmpty(runId), "-", runId), message, Environment.NewLine)

            Dim brandDir As String = BrandDirectory(brand)

            SyncLock _sync
                ' Purging runs before the month folder is created, so a month folder just created
                ' for this write can never be removed as empty before the append.
                PurgeOldLogs(brandDir, n.Date)

                Dim monthDir As String = Path.Combine(brandDir, n.ToString("yyyy-MM"))
                Directory.CreateDirectory(monthDir)

                ' The file name uses the lowercased brand, but the folder uses the brand as
                ' passed. A null brand throws here or earlier and is swallowed, so nothing is
                ' logged.
                File.AppendAllText(Path.Combine(monthDir, String.Format("{0:yyyy-MM-dd}-{1}-sync.log", n, brand.ToLowerInvariant())), line)
            End SyncLock
        Catch
            ' Never let logging break the sync.
        End Try
    End Sub

    ''' <summary>
    ''' Delete log files outside the retention window under brandDirectory, then remove
    ''' any month folder left empty. Runs once per brand per day. Caller holds _sync.
    ''' </summary>
    Private Shared Sub PurgeOldLogs(ByVal brandDirectory As String, ByVal today As Date)
        Try
            Dim lastDate As Date = Nothing
            ' The purge date is recorded before the folder check and before any deletion, so a
            ' failing or missing folder is not retried until the next day.
            If _lastPurgeDate.TryGetValue(brandDirectory, lastDate) AndAlso lastDate = today Then
                Return
            End If
            _lastPurgeDate(brandDirectory) = today

            If Not Directory.Exists(brandDirectory) Then
                Return
            End If

            ' Example with RetentionDays 15 and today 2026-05-17: the cutoff is 2026-05-03 00:00,
            ' so files last written from 05-03 to 05-17 (15 days) stay. Age comes from the last
            ' write time, not from the date in the file name.
            Dim cutoff As Date = today.AddDays(-(RetentionDays - 1))
            For Each monthDir As String In Directory.GetDirectories(brandDirectory)
                Try
                    For Each f As String In Directory.GetFiles(monthDir, "*.log")
                        ' Each file has its own Try, so one locked file does not stop the rest
                        ' from being purged.
                        Try
                            If File.GetLastWriteTime(f) < cutoff Then
                                File.Delete(f)
                            End If
                        Catch
                        End Try
                    Next
                    ' A month folder is removed only when nothing at all is left in it, including
                    ' non-.log files.
                    If Directory.GetFileSystemEntries(monthDir).Length = 0 Then
                        Directory.Delete(monthDir)
                    End If
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

#End Region

#Region " Descriptive Order Id / POS state "

    ''' <summary>"host/database" of the POS connection.</summary>
    Public Shared Function DescribePOSDatabase() As String
        Try
            Dim b As New SqlConnectionStringBuilder(SmartSQLClient.Instance().SmartSQLClientConnectionString)
            Return String.Format("{0}/{1}", b.DataSource, b.InitialCatalog)
        Catch
            Return "(unknown)"
        End Try
    End Function

    ''' <summary>Joins one column of a DataTable into "a, b, c" (blank when absent/empty).</summary>
    Public Shared Function JoinColumn(ByVal dt As DataTable, ByVal columnName As String) As String
        If dt Is Nothing OrElse Not dt.Columns.Contains(columnName) Then
            Return ""
        End If
        Dim values As New System.Collections.Generic.List(Of String)
        For Each r As DataRow In dt.Rows
            ' A DBNull shows as "(null)" here, whereas ColumnText returns "".
            values.Add(If(IsDBNull(r(columnName)), "(null)", r(columnName).ToString()))
        Next
        Return String.Join(", ", values)
    End Function

    ''' <summary>Descriptive Order Id carrying every number a store / dispatcher may ask about.</summary>
    Public Shared Function DescribeOrder(ByVal oRow As DataRow, ByVal orderMIdColumn As String) As String
        Return String.Format("OrderId={0} Short={1} Merchant={2} OrderMId={3} State={4} Status={5}", ColumnText(oRow, "OrderId"), ColumnText(oRow, "ShortOrderNumber"), ColumnText(oRow, "MerchantID"), ColumnText(oRow, orderMIdColumn), ColumnText(oRow, "GrabOrderState"), ColumnText(oRow, "OrderStatus"))
    End Function

    Private Shared Function ColumnText(ByVal oRow As DataRow, ByVal columnName As String) As String
        If oRow Is Nothing OrElse Not oRow.Table.Columns.Contains(columnName) OrElse IsDBNull(oRow(columnName)) Then
            Return ""
        End If
        Return oRow(columnName).ToString()
    End Function

    ''' <summary>Snapshot of one POS order row: GrabOrderState, OrderStatus and the POS server time.</summary>
    Public NotInheritable Class POSOrderSnapshot
        Public ReadOk As Boolean
        Public Found As Boolean
        Public Text As String = ""
        Public POSTime As Date?
    End Class

    ''' <summary>
    ''' Reads the GrabOrderState and OrderStatus of an order as currently recorded in
    ''' the POS - used to record what the POS held before this sync run changes the
    ''' order, and to verify the change afterwards.
    ''' </summary>
    ''' <remarks>Read-only and fault tolerant: never throws, returns ReadOk=False on failure.</remarks>
    Public Shared Function ReadPOSOrder(ByVal tableName As String, ByVal orderMIdColumn As String, ByVal orderMId As String) As POSOrderSnapshot
        Dim s As New POSOrderSnapshot
        Try
            ' Only the OrderMId value is a parameter. The table and column names go into the SQL
            ' text as given. GETDATE() returns the POS server clock, not the local clock.
            Dim cmd As New SmartSQLClientCommand(String.Format("Select GrabOrderState, OrderStatus, GETDATE() As POSTime From {0} Where {1}=@OrderMId#s", tableName, orderMIdColumn))
            cmd.SetParameter("OrderMId", orderMId)
            Dim errors As New SmartAccErrMsgList()
            Dim dt As DataTable = cmd.ExecuteDataTable(errors)

            ' Any reported error counts as a failed read, even if a table came back.
            If dt Is Nothing OrElse errors.Count > 0 Then
                s.Text = "(read failed: " & OneLine(errors.Text) & ")"
            ElseIf dt.Rows.Count = 0 Then
                s.ReadOk = True
                s.Text = "(not in POS)"
            Else
                s.ReadOk = True
                s.Found = True
                ' If several rows match, only the first is reported.
                s.Text = String.Format("State={0} Status={1}", ColumnText(dt.Rows(0), "GrabOrderState"), ColumnText(dt.Rows(0), "OrderStatus"))
                If Not IsDBNull(dt.Rows(0)("POSTime")) Then
                    s.POSTime = Convert.ToDateTime(dt.Rows(0)("POSTime"))
                End If
            End If
        Catch ex As Exception
            s.Text = "(read failed: " & OneLine(ex.Message) & ")"
        End Try
        Return s
    End Function

    ''' <summary>Joins a before-and-after POS snapshot for one log line.</summary>
    Public Shared Function DescribePOSChange(ByVal posBefore As POSOrderSnapshot, ByVal posAfter As POSOrderSnapshot) As String
        Dim s As String = "POS before: " & If(posBefore Is Nothing, "(not read)", posBefore.Text)
        If posAfter IsNot Nothing Then
            ' "(verified)" only means the after-read found the row. The before and after values
            ' are not compared.
            s &= " | POS after: " & posAfter.Text & If(posAfter.Found, " (verified)", "")
        End If
        Return s
    End Function

    ''' <summary>Returns messages(startIndex) .. end of a StringCollection joined into one line.</summary>
    ''' <remarks>
    ''' Used to capture, per order, the messages raised while syncing that order.
    ''' </remarks>
    Public Shared Function TextSince(ByVal list As StringCollection, ByVal startIndex As Integer) As String
        If list Is Nothing Then
            Return ""
        End If
        Dim parts As New System.Collections.Generic.List(Of String)
        ' A negative start is treated as 0. A start at or past Count returns "".
        For i As Integer = Math.Max(startIndex, 0) To list.Count - 1
            parts.Add(list(i))
        Next
        Return OneLine(String.Join(" | ", parts))
    End Function

    ''' <summary>Flattens the message to one truncated, insert-safe single line.</summary>
    Public Shared Function OneLine(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return ""
        End If
        ' CR and LF are replaced separately, so a CRLF becomes two spaces.
        Dim flat As String = text.Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        ' The result can be up to 1003 characters: 1000 kept plus "...".
        If flat.Length > MaxErrorLength Then
            flat = flat.Substring(0, MaxErrorLength) & "..."
        End If
        Return flat
    End Function

#End Region

End Class
