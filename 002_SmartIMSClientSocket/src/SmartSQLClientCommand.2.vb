Imports System.Globalization
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports RemObjects.DataAbstract
Imports SmartAccLibrary

Public Class SmartSQLClientCommand
    Public Property DtMaster As DataTable

    Private _SQL As String

    Public Property SQL As String
        Set(value As String)
            _SQL = value
            ' Clearing first means reassigning SQL discards all earlier parameters and their
            ' values. Changing StartChar or EndChar afterwards does not re-parse, so after
            ' changing them SQL must be assigned again.
            DtParameter.Rows.Clear()
            ParseParameters(SQL, StartChar, EndChar)
        End Set
        Get
            Return _SQL
        End Get
    End Property

    Private Property GeneratedScript As String

    Public Property DtParameter As DataTable
    Public Property StartChar As Char = "@"c
    Public Property EndChar As Char = "#"c
    Sub New(sSql As String)
        ' The table must exist before SQL is assigned below, because the setter clears and fills
        ' it. The StartChar and EndChar initializers have already run at this point, so the
        ' defaults apply to this first parse.
        Me.DtParameter = New DataTable("sqlParameter")

        With Me.DtParameter
            .Columns.Add("ParameterName", GetType(String))
            .Columns.Add("Type", GetType(Char))
            .Columns.Add("Value", GetType(String))
        End With
        SQL = sSql
    End Sub

    Private Sub ParseParameters(SqlString As String, startChar As Char, endChar As Char)
        Dim _paramName As String = ""
        Dim _length As Integer = SqlString.Length
        Dim i, j, StartIndex, EndIndex As Integer
        Dim paramType As Char

        Try
            For i = 0 To _length - 1
                Dim c = SqlString.Substring(i, 1)
                If SqlString.Substring(i, 1) = startChar Then
                    StartIndex = i
                    EndIndex = -1
                    For j = i + 1 To _length - 1
                        If SqlString.Substring(j, 1) = startChar Then Exit For
                        If SqlString.Substring(j, 1) = endChar Then
                            EndIndex = j
                            paramType = CChar(SqlString.Substring(j + 1, 1))
                            Exit For
                        End If
                    Next

                    If EndIndex <> -1 Then
                        _paramName = SqlString.Substring(StartIndex + 1, EndIndex - (StartIndex + 1))
                        SetParameterName(_paramName, paramType)
                    End If
                End If
            Next i
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{SqlString}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SetParameterName(parameterName As String, parameterType As Char)
        Try
            ' Value stays DBNull until a SetParameter call fills it, which Replace relies on to
            ' tell set parameters from unset ones.
            Dim newRow = Me.DtParameter.NewRow()
            newRow.Item("ParameterName") = parameterName
            newRow.Item("Type") = parameterType

            Me.DtParameter.Rows.Add(newRow)
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces only the first placeholder named ParameterName in GeneratedScript, then stops.
    ''' GenerateScript calls it once per DtParameter row, so a name that occurs n times (n rows)
    ''' gets n replacements. The scan runs over the snapshot SqlText, which stays in step because
    ''' each call makes at most one edit.
    ''' </summary>
    Private Sub Replace(ParameterName As String)
        Dim SqlText As String = GeneratedScript
        Dim paramName As String = ""

        Dim length As Integer = SqlText.Length
        Try
            For i As Integer = 0 To length - 1
                Dim c = SqlText.Substring(i, 1)
                If SqlText.Substring(i, 1) = StartChar Then
                    Dim StartIndex As Integer = i
                    Dim EndIndex As Integer = -1
                    Dim paramType As Char
                    For j As Integer = i + 1 To length - 1
                        If SqlText.Substring(j, 1) = StartChar Then Exit For
                        If SqlText.Substring(j, 1) = EndChar Then
                            EndIndex = j
                            paramType = CChar(SqlText.Substring(j + 1, 1))
                            Exit For
                        End If
                    Next
                    If EndIndex <> -1 Then
                        paramName = SqlText.Substring(StartIndex + 1, EndIndex - (StartIndex + 1))
                        ' The Value Is Not Null filter returns only filled rows. SetParameter
                        ' fills only the first row of a name, so every occurrence of that name
                        ' receives this same literal.
                        Dim rows() As DataRow = Me.DtParameter.Select($"ParameterName='{ParameterName}' And Value Is Not Null")
                        ' A parameter that was never set ends the scan, and its placeholder stays
                        ' verbatim in the script.
                        If rows.Length <= 0 Then Exit For
                        ' An empty value counts as unset. A placeholder with a different name is
                        ' skipped, and the scan moves on to the next one.
                        If rows(0).Item("Value").ToString() <> "" And rows(0).Item("ParameterName").ToString() = paramName Then
                            ' Inserting after the type letter before removing keeps StartIndex and
                            ' EndIndex valid. Example: "x=@A#N;" with value "5" has start 2 and
                            ' end 4; inserting at 6 gives "x=@A#N5;", and removing 4 characters
                            ' from 2 gives "x=5;".
                            GeneratedScript = GeneratedScript.Insert(EndIndex + 2, CStr(rows(0).Item("Value")))
                            GeneratedScript = GeneratedScript.Remove(StartIndex, (EndIndex - StartIndex) + 2)
                            Exit For
                        End If
                    End If
                End If
            Next i
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{SqlText}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub SetParameter(ParamName As String, ParamValue As String)
        Try
            Dim foundRows() As DataRow
            Dim filterExpression = $"ParameterName='{ParamName}'"
            foundRows = Me.DtParameter.Select(filterExpression)
            If foundRows.Length > 0 Then
                ' Doubling single quotes keeps the value inside its quoted literal, so it's
                ' becomes 'it''s'.
                Dim sPar As String = ParamValue.Replace("'", "''")
                Select Case foundRows(0).Item("Type").ToString()
                    Case "S", "s"
                        foundRows(0).Item("value") = String.Format("'{0}'", sPar)
                    Case "N", "n"
                        Dim number As Decimal
                        ' The number is checked with invariant culture, so the decimal separator
                        ' must be '.'. An empty value passes, is stored empty and is treated by
                        ' Replace as unset, which leaves the placeholder in place. Numbers are
                        ' stored without quotes.
                        If sPar <> "" AndAlso Not Decimal.TryParse(sPar, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                            Throw New FormatException($"Value of parameter {ParamName} is not a number: {ParamValue}")
                        End If
                        foundRows(0).Item("value") = sPar.Trim()
                    Case "D", "d"
                        Dim dt As DateTime = Nothing
                        ' DateTime.Parse uses the current culture. If it fails, the catch below
                        ' shows a message box and the stored value is left unchanged.
                        dt = DateTime.Parse(sPar)
                        foundRows(0).Item("value") = String.Format("'{0}'", dt.ToString("yyyy-MM-dd"))
                    Case "T", "t"
                        Dim dt As DateTime = Nothing
                        dt = DateTime.Parse(sPar)
                        foundRows(0).Item("value") = String.Format("'{0}'", dt.ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        foundRows(0).Item("value") = String.Format("'{0}'", sPar)
                End Select
            Else
                MessageBox.Show($"Parameter {ParamName} is not exists in the command.{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The D and T types format with explicit patterns. S and unknown types use the current
    ''' culture's default date text.
    ''' </summary>
    Public Sub SetParameter(ParamName As String, ParamValue As Date)
        Try
            Dim foundRows() As DataRow
            Dim filterExpression = $"ParameterName='{ParamName}'"
            foundRows = Me.DtParameter.Select(filterExpression)
            If foundRows.Length > 0 Then
                Select Case foundRows(0).Item("Type").ToString()
                    Case "S", "s"
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "N", "n"
                        foundRows(0).Item("value") = ParamValue
                    Case "D", "d"
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd"))
                    Case "T", "t"
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show($"Parameter {ParamName} is not exists in the command.{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub SetParameter(ParamName As String, ParamValue As Integer)

        Try
            Dim foundRows() As DataRow
            Dim filterExpression = $"ParameterName='{ParamName}'"
            foundRows = Me.DtParameter.Select(filterExpression)
            If foundRows.Length > 0 Then
                Select Case foundRows(0).Item("Type").ToString()
                    Case "S", "s"
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "N", "n"
                        foundRows(0).Item("value") = ParamValue
                    Case "D", "d"
                        ' FromOADate reads the integer as an OLE Automation day count, so D and T
                        ' types receive that date at midnight.
                        foundRows(0).Item("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd"))
                    Case "T", "t"
                        foundRows(0).Item("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show($"Parameter {ParamName} is not exists in the command.{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{SQL}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The D and T types read the number as an OLE Automation date, with the fractional part
    ''' becoming the time of day. Unlike the other overloads, the not-found message here omits the
    ''' SQL text.
    ''' </summary>
    Public Sub SetParameter(ParamName As String, ParamValue As Double)
        Try

            Dim foundRows() As DataRow
            Dim filterExpression = $"ParameterName='{ParamName}'"
            foundRows = Me.DtParameter.Select(filterExpression)
            If foundRows.Length > 0 Then
                Select Case foundRows(0).Item("Type").ToString()
                    Case "S", "s"
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "N", "n"
                        ' Invariant culture keeps '.' as the decimal separator here. The S and
                        ' Else cases use current-culture formatting.
                        foundRows(0).Item("value") = ParamValue.ToString(CultureInfo.InvariantCulture)
                    Case "D", "d"
                        foundRows(0).Item("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd"))
                    Case "T", "t"
                        foundRows(0).Item("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        foundRows(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show($"Parameter {ParamName} is not exists in the command ", "Command Error ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show($"Exception with message: " & ex.Message, "Command Error ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Substitutes parameters in DtParameter row order, editing the GeneratedScript field in place.
    ''' An exception stops the remaining substitutions, and the partially substituted text is still
    ''' returned.
    ''' </summary>
    Public Function GenerateScript(sqlstr As String) As String
        Me.GeneratedScript = sqlstr

        Try
            For Each r As DataRow In DtParameter.Rows
                Replace(CType(r.Item("ParameterName"), String))
            Next
        Catch ex As Exception
            MessageBox.Show($"Exception with message: {ex.Message}{vbCrLf}{vbCrLf}{sqlstr}", "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Me.GeneratedScript
    End Function

    Public Sub ExecuteNonQueryCommand()
        Try
            Dim ErrorMessageList As New SmartAccErrMsgList()
            ' The list created on the line above is replaced by the client's result.
            ErrorMessageList = SmartSQLClient.Instance().ExecuteNonQuery(GenerateScript(Me.SQL))
            ' Turning client errors into an exception lets one catch report both kinds of failure
            ' in a message box; nothing reaches the caller.
            If ErrorMessageList.Count > 0 Then Throw New Exception(ErrorMessageList.Text)
        Catch ex As Exception
            MessageBox.Show("Exception with message: " & ex.Message, "Error ExecuteNonQueryCommand", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ExecuteNonQueryCommand, but client errors and exceptions propagate to the
    ''' caller.
    ''' </summary>
    Public Sub ExecuteNonQueryCommandWithoutTry()
        Dim ErrorMessageList As New SmartAccErrMsgList()
        ErrorMessageList = SmartSQLClient.Instance().ExecuteNonQuery(GenerateScript(Me.SQL))
        If ErrorMessageList.Count > 0 Then Throw New Exception(ErrorMessageList.Text)
    End Sub

    ''' <summary>
    ''' strErrorMessage is left unchanged on success, so the caller should initialize it before the
    ''' call. Failures are reported only through this parameter.
    ''' </summary>
    Public Sub ExecuteNonQueryCommand(ByRef strErrorMessage As String)
        Try
            Dim ErrorMessageList As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQuery(GenerateScript(Me.SQL))
            If ErrorMessageList IsNot Nothing AndAlso ErrorMessageList.Count > 0 Then strErrorMessage = ErrorMessageList.Text
        Catch ex As Exception
            strErrorMessage = $"Exception with message: {ex.Message}"
        End Try
    End Sub

    Public Sub ExecuteNonQueryCommand(ByRef eRsc As SmartAccErrMsgList)
        Try
            Dim ErrorMessageList As New SmartAccErrMsgList()
            ' Blocking on Result makes the call synchronous. A task failure arrives wrapped in an
            ' AggregateException, and that wrapper's message is what gets added to eRsc.
            ErrorMessageList = SmartSQLClient.Instance().ExecuteNonQueryAsync(GenerateScript(Me.SQL)).Result
            If ErrorMessageList.Count > 0 Then eRsc.Add(ErrorMessageList.Text)
        Catch ex As Exception
            eRsc.Add($"ExecuteDataTable Exception with message: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Same body as the overload above; it also waits on Result, so it returns only after the
    ''' command has completed.
    ''' </summary>
    Public Sub ExecuteNonQueryCommandAsync(ByRef eRsc As SmartAccErrMsgList)
        Try
            Dim ErrorMessageList As New SmartAccErrMsgList()
            ErrorMessageList = SmartSQLClient.Instance().ExecuteNonQueryAsync(GenerateScript(Me.SQL)).Result
            If ErrorMessageList.Count > 0 Then eRsc.Add(ErrorMessageList.Text)
        Catch ex As Exception
            eRsc.Add("ExecuteDataTable Exception with message: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the call fails, after showing a message box.
    ''' </summary>
    Public Function ExecuteDataTable() As DataTable
        Dim returnDataTable As DataTable = Nothing
        Try
            returnDataTable = SmartSQLClient.Instance().ExecuteDataTableAsync(GenerateScript(Me.SQL)).Result
        Catch ex As Exception
            MessageBox.Show("Exception with message: " & ex.Message, "Error ExecuteDataTable", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return returnDataTable
    End Function

    ''' <summary>
    ''' Returns Nothing on failure and appends the message to eRsc instead of showing it.
    ''' </summary>
    Public Function ExecuteDataTable(ByRef eRsc As SmartAccErrMsgList) As DataTable
        Dim returnDataTable As DataTable = Nothing
        Try
            returnDataTable = SmartSQLClient.Instance().ExecuteDataTableAsync(GenerateScript(Me.SQL)).Result
        Catch ex As Exception
            eRsc.Add("ExecuteDataTable Exception with message: " & ex.Message)
        End Try

        Return returnDataTable
    End Function
End Class
