Public Class SmartCommand

    Public Property DtMaster As DataTable

    Private FSQL As String
    ''' <summary>
    ''' Assigning the text discards every recorded parameter and value, then re-reads placeholders
    ''' with the current StartChar and EndChar. Changing the delimiters afterwards leaves the
    ''' recorded rows as they are until SQL is assigned again, while Replace already uses the new
    ''' delimiters.
    ''' </summary>
    Public Property SQL As String
        Get
            Return FSQL
        End Get
        Set(ByVal value As String)
            FSQL = value
            DtParameter.Rows.Clear()
            ParseParameters(SQL, StartChar, EndChar)
        End Set
    End Property

    Private FGeneratedScript As String
    ''' <summary>
    ''' Working buffer shared by GenerateScript and Replace: GenerateScript resets it on each call,
    ''' and each Replace call rewrites one placeholder inside it.
    ''' </summary>
    Private Property GeneratedScript As String
        Get
            Return FGeneratedScript
        End Get
        Set(ByVal value As String)
            FGeneratedScript = value
        End Set
    End Property

    ''' <summary>
    ''' Holds one row per placeholder occurrence, so a name used twice gets two rows. The Value
    ''' column stays null until a SetParameter call fills it with ready-to-paste SQL text.
    ''' </summary>
    Public Property DtParameter As DataTable

    ''' <summary>
    ''' Placeholder syntax is StartChar, name, EndChar, then a single type character: s, n, l, d or
    ''' t in either case, or anything else for a quoted literal.
    ''' </summary>
    Public Property StartChar As Char = "@"
    Public Property EndChar As Char = "#"

    ''' <summary>
    ''' The table must exist before SQL is assigned, because the SQL setter clears it and fills it
    ''' with rows.
    ''' </summary>
    Public Sub New(ByVal sSql As String)
        DtParameter = New DataTable("sqlParameter")
        With DtParameter
            .Columns.Add("ParameterName", GetType(String))
            .Columns.Add("Type", GetType(Char))
            .Columns.Add("Value", GetType(String))
        End With
        SQL = sSql
    End Sub

    Private Sub ParseParameters(ByVal SqlString As String, ByVal startChar As Char, ByVal endChar As Char)
        Dim myparameter As String = ""
        Dim mylenght As Integer = SqlString.Length
        Dim k, i, s, e As Integer
        Dim mytype As Char
        Try
            For k = 0 To mylenght - 1
                Dim sChar As String = SqlString.Substring(k, 1)
                If SqlString.Substring(k, 1) = startChar Then
                    s = k
                    e = -1
                    ' If another start character turns up first, the current one is dropped, so
                    ' "@a @b#s" records only "b" with type 's'.
                    For i = k + 1 To mylenght - 1
                        'check if next found start char then exit
                        If SqlString.Substring(i, 1) = startChar Then
                            Exit For
                        ElseIf SqlString.Substring(i, 1) = endChar Then
                            e = i
                            mytype = SqlString.Substring(i + 1, 1)
                            Exit For
                        End If
                    Next
                    If e <> -1 Then
                        myparameter = SqlString.Substring(s + 1, e - (s + 1))
                        SetParameterName(myparameter, mytype)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the row with Value left null. Replace skips rows whose Value is null, so a placeholder
    ''' without a SetParameter call stays in the generated text.
    ''' </summary>
    Private Sub SetParameterName(ByVal parameterName As String, ByVal parameterType As Char)
        Try
            Dim dr As DataRow
            dr = DtParameter.NewRow
            dr("ParameterName") = parameterName
            dr("Type") = parameterType
            DtParameter.Rows.Add(dr)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Tries the invariant format first, so "1234.5" is accepted anywhere. Otherwise it falls back
    ''' to the current culture with thousands separators; under a comma-decimal culture, "1.234,5"
    ''' becomes 1234.5. The result is always written with a dot, such as "1234.5". If both parses
    ''' fail, the exception goes to the caller.
    ''' </summary>
    Private Shared Function FormatNumericValue(ByVal value As String) As String
        Dim number As Decimal
        If Not Decimal.TryParse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, number) Then
            number = Decimal.Parse(value, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.CurrentCulture)
        End If
        Return number.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Substitutes at most one placeholder per call: the first one in GeneratedScript whose name
    ''' equals ParameterName and whose row has a non-empty Value. GenerateScript calls it once per
    ''' row, so a name with two rows fills its first two occurrences on successive calls.
    ''' </summary>
    Private Sub Replace(ByVal ParameterName As String, Optional ByVal IsExecuteToDatabase As Boolean = False)
        ' The name is pasted into a DataTable.Select filter below, so names containing a quote are
        ' left untouched.
        If ParameterName.Contains("'") Then Exit Sub
        Dim mySQL As String = GeneratedScript
        Dim myparameter As String = ""
        Dim mylenght As Integer = mySQL.Length

        Try
            Dim k, i, s, e As Integer
            Dim mytype As Char
            For k = 0 To mylenght - 1
                Dim sChar As String = mySQL.Substring(k, 1)
                If mySQL.Substring(k, 1) = StartChar Then
                    s = k
                    e = -1
                    For i = k + 1 To mylenght - 1
                        'check if next found start char then exit
                        If mySQL.Substring(i, 1) = StartChar Then
                            Exit For
                        ElseIf mySQL.Substring(i, 1) = EndChar Then
                            e = i
                            mytype = mySQL.Substring(i + 1, 1)
                            Exit For
                        End If
                    Next
                    If e <> -1 Then
                        myparameter = mySQL.Substring(s + 1, e - (s + 1))
                        Dim dr() As DataRow
                        ' Only rows that already hold a value qualify. When none does, the Exit
                        ' For below stops the scan and the placeholder stays in the text.
                        Dim myFilter As String = String.Format("ParameterName='{0}' And Value Is Not Null", ParameterName)
                        dr = DtParameter.Select(myFilter)
                        If dr.Length > 0 Then
                            ' A placeholder with a different name, or an empty value, moves the
                            ' scan to the next start character instead of stopping.
                            If dr(0)("Value").ToString <> "" And dr(0)("ParameterName").ToString = myparameter Then
                                Dim myValue As String = dr(0)("Value")
                                If IsExecuteToDatabase Then
                                    ' When running against the database, a quoted string value
                                    ' gets an N prefix (N'abc') so the server reads it as a
                                    ' Unicode literal.
                                    If myValue.Length > 0 AndAlso myValue.Substring(0, 1).ToString = "'" Then
                                        myValue = "N" & myValue
                                    End If
                                End If
                                ' The value goes in first, right after the type character, and
                                ' then the placeholder is cut out. Example: "id=@Id#n AND" has s=3
                                ' and e=6; inserting "5" at 8 gives "id=@Id#n5 AND", and removing
                                ' 5 characters from 3 gives "id=5 AND".
                                GeneratedScript = GeneratedScript.Insert(e + 2, myValue)
                                GeneratedScript = GeneratedScript.Remove(s, e - s + 2)
                            Else
                                Continue For
                            End If
                        End If
                        ' Reached after a successful substitution or when no row had a value. In
                        ' both cases this call is finished.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Catch-all overload for boxed values. It converts the value to the type the placeholder
    ''' declares and re-dispatches to the matching typed overload, which does the formatting. DBNull
    ''' becomes the bare text NULL for every type.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Object)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Select Case dr(0)("Type").ToString
                    Case "s", "S"
                        If IsDBNull(ParamValue) Then
                            ' NULL is stored unquoted, so it lands in the SQL as a keyword rather
                            ' than a string.
                            dr(0)("value") = String.Format("{0}", "NULL")
                        Else
                            SetParameter(ParamName, ParamValue.ToString)
                        End If
                    Case "n", "N"
                        If IsDBNull(ParamValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            ' Passes through Decimal so that strings and other numeric types
                            ' convert, then reaches the Double overload, which writes invariant
                            ' text such as "12.5".
                            SetParameter(ParamName, Convert.ToDouble(Convert.ToDecimal(ParamValue)))
                        End If
                    Case "l", "L"
                        If IsDBNull(ParamValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToInt64(ParamValue))
                        End If
                    Case "d", "D"
                        If IsDBNull(ParamValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToDateTime(ParamValue))
                        End If
                    Case "t", "T"
                        If IsDBNull(ParamValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToDateTime(ParamValue))
                        End If
                    Case Else
                        If IsDBNull(ParamValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            ' Unknown type characters produce a quoted literal with embedded
                            ' quotes doubled, so O'Brien becomes 'O''Brien'.
                            dr(0)("value") = String.Format("'{0}'", ParamValue.ToString.Replace("'", "''"))
                        End If
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the value from the column of the row that has the same name as the parameter, then
    ''' formats it exactly as the Object overload does. A row without that column throws, and the
    ''' exception is discarded.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As DataRow)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Dim rowValue As Object = ParamValue(ParamName)
                Select Case dr(0)("Type").ToString
                    Case "s", "S"
                        If IsDBNull(rowValue) Then
                            dr(0)("value") = String.Format("{0}", "NULL")
                        Else
                            SetParameter(ParamName, rowValue.ToString)
                        End If
                    Case "n", "N"
                        If IsDBNull(rowValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToDouble(Convert.ToDecimal(rowValue)))
                        End If
                    Case "l", "L"
                        If IsDBNull(rowValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToInt64(rowValue))
                        End If
                    Case "d", "D"
                        If IsDBNull(rowValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToDateTime(rowValue))
                        End If
                    Case "t", "T"
                        If IsDBNull(rowValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            SetParameter(ParamName, Convert.ToDateTime(rowValue))
                        End If
                    Case Else
                        If IsDBNull(rowValue) Then
                            dr(0)("value") = "NULL"
                        Else
                            dr(0)("value") = String.Format("'{0}'", rowValue.ToString.Replace("'", "''"))
                        End If
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' All other overloads end up here for text values. Quotes are doubled before any type-specific
    ''' handling, and an empty string means NULL for the numeric and date types.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As String)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Dim myValue As String = ParamValue.Replace("'", "''")
                Select Case dr(0)("Type").ToString
                    Case "s", "S"
                        dr(0)("value") = String.Format("'{0}'", myValue)
                    Case "n", "N"
                        ' Empty input becomes NULL rather than an empty literal, which would not
                        ' be valid SQL for a number.
                        If myValue = String.Empty Then
                            dr(0)("value") = "NULL"
                        Else
                            ' Type l goes through the same decimal formatting, so "3.7" is kept as
                            ' 3.7 and not truncated to a whole number.
                            dr(0)("value") = FormatNumericValue(myValue)
                        End If
                    Case "l", "L"
                        If myValue = String.Empty Then
                            dr(0)("value") = "NULL"
                        Else
                            dr(0)("value") = FormatNumericValue(myValue)
                        End If
                    Case "d", "D"
                        If myValue = String.Empty Then
                            dr(0)("value") = "NULL"
                        Else
                            Dim mydt As DateTime = New DateTime
                            ' Parsed with the current culture, then rewritten as 'yyyy-MM-dd';
                            ' with an en-US culture, "3/4/2024" gives '2024-03-04'.
                            mydt = DateTime.Parse(myValue)
                            dr(0)("value") = String.Format("'{0}'", mydt.ToString("yyyy-MM-dd"))
                        End If
                    Case "t", "T"
                        If myValue = String.Empty Then
                            dr(0)("value") = "NULL"
                        Else
                            Dim mydt As DateTime = New DateTime
                            mydt = DateTime.Parse(myValue)
                            dr(0)("value") = String.Format("'{0}'", mydt.ToString("yyyy-MM-dd HH:mm:ss"))
                        End If
                    Case Else
                        dr(0)("value") = String.Format("'{0}'", myValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Unlike the other overloads, this one reports conversion failures, such as an
            ' unparsable date, to the user instead of discarding them.
            MessageBox.Show(String.Format("Parameter {0} could not be set.{1}{1}{2}", ParamName, vbCrLf, ex.Message), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Date types are quoted in a fixed year-month-day layout. For s and unknown types, the value
    ''' is quoted in the default DateTime text format of the current culture.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As DateTime)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Select Case dr(0)("Type").ToString
                    Case "s", "S"
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        dr(0)("value") = ParamValue
                    Case "l", "L"
                        dr(0)("value") = ParamValue
                    Case "d", "D"
                        dr(0)("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd"))
                    Case "t", "T"
                        dr(0)("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' A whole number cannot fill a date placeholder, so d and t store DBNull. Replace then finds
    ''' no value, and the placeholder stays in the text.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Integer)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Select Case dr(0)("Type").ToString
                    Case "s", "S"
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        dr(0)("value") = ParamValue
                    Case "l", "L"
                        dr(0)("value") = ParamValue
                    Case "d", "D"
                        dr(0)("value") = DBNull.Value
                    Case "t", "T"
                        dr(0)("value") = DBNull.Value
                    Case Else
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same mapping as the Integer overload, for 64-bit values coming from the Object and DataRow
    ''' overloads.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Long)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Dim myType As String = dr(0)("Type").ToString
                Select Case myType
                    Case "s", "S"
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        dr(0)("value") = ParamValue
                    Case "l", "L"
                        dr(0)("value") = ParamValue
                    Case "d", "D"
                        dr(0)("value") = DBNull.Value
                    Case "t", "T"
                        dr(0)("value") = DBNull.Value
                    Case Else
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' For n and l, the number is written with the invariant culture (12.5 gives "12.5") so that
    ''' the decimal separator is always a dot. The quoted s and unknown cases use the current
    ''' culture's format.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Double)
        Try
            Dim dr() As DataRow
            Dim myFilter As String = String.Format("ParameterName='{0}'", ParamName)
            dr = DtParameter.Select(myFilter)
            If dr.Length > 0 Then
                Select Case dr(0)("Type").ToString
                    Case "s", "S"
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        dr(0)("value") = ParamValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Case "l", "L"
                        dr(0)("value") = ParamValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Case "d", "D"
                        dr(0)("value") = DBNull.Value
                    Case "t", "T"
                        dr(0)("value") = DBNull.Value
                    Case Else
                        dr(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Substitutes the recorded parameter values into the given text instead of SQL. The parameter
    ''' rows still come from the last SQL assignment, so the text should use the same placeholders.
    ''' </summary>
    Public Function GenerateScript(ByVal sqlstr As String, Optional ByVal IsExecuteToDatabase As Boolean = False) As String
        GeneratedScript = sqlstr
        Try
            Dim dr As DataRow
            For Each dr In DtParameter.Rows
                ' Rows are visited in the order they were parsed, and each one fills at most one
                ' occurrence, which is why duplicate placeholders need their duplicate rows.
                Replace(dr("ParameterName"), IsExecuteToDatabase)
            Next
        Catch ex As Exception
        End Try
        Return GeneratedScript
    End Function

    ''' <summary>
    ''' Same substitution applied to the current SQL text; the stored SQL itself is never changed.
    ''' </summary>
    Public Function GenerateScript(Optional ByVal IsExecuteToDatabase As Boolean = False) As String
        GeneratedScript = SQL
        Try
            Dim dr As DataRow
            For Each dr In DtParameter.Rows
                Replace(dr("ParameterName"), IsExecuteToDatabase)
            Next
        Catch ex As Exception
        End Try
        Return GeneratedScript
    End Function

    ''' <summary>
    ''' Each call opens its own server session using the server address from SmartConnectionLib and
    ''' the last login from SmartClientEmbeddedDB. Server-reported errors and exceptions are
    ''' appended to eRsc, and in that case the result stays 0.
    ''' </summary>
    Public Function ExecuteNonQueryCommand(ByRef eRsc As SmartAccErrMsgList) As Integer
        ExecuteNonQueryCommand = Nothing
        Dim dbres As Integer
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            Dim Rs As New SmartAccErrMsgList
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName,
            SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)

            ' True turns on the N prefix for quoted string values in the script sent to the
            ' server.
            dbres = myServerCon.DBExecuteSQL(GenerateScript(SQL, True), Rs)
            ' Errors reported by the server are gathered in a local list and added to the caller's
            ' list as a single text entry.
            If Rs.Count > 0 Then eRsc.Add(Rs.Text)

            ExecuteNonQueryCommand = dbres
        Catch ex As Exception
            eRsc.Add(String.Format("ExecuteNonQueryCommand Exception with message: {0}", ex.Message))
        Finally
            Try
                ' The session is logged out even after a failure. A logout error is recorded in
                ' eRsc rather than replacing the result.
                If myServerCon IsNot Nothing Then myServerCon.SmartLoginService.Logout()
            Catch ex As Exception
                eRsc.Add(String.Format("ExecuteNonQueryCommand Exception with message: myServerCon.SmartLoginService.Logout() {0}", ex.Message))
            End Try
        End Try
        Return dbres
    End Function

    ''' <summary>
    ''' Runs the generated script as a query and returns the server's table, named "result". When
    ''' the call throws, the method returns Nothing and the message is added to eRsc.
    ''' </summary>
    Public Function ExecuteDataTable(ByRef eRsc As SmartAccErrMsgList) As DataTable
        ExecuteDataTable = Nothing
        Dim myDT As DataTable = Nothing
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            Dim Rs As New SmartAccErrMsgList
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName,
            SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)

            myDT = myServerCon.DBGetTableFromSQL("result", GenerateScript(SQL, True), Rs, -1)
            If Rs.Count > 0 Then eRsc.Add(Rs.Text)

            ExecuteDataTable = myDT
        Catch ex As Exception
            eRsc.Add(String.Format("ExecuteDataTable Exception with message: {0}", ex.Message))
        Finally
            Try
                If myServerCon IsNot Nothing Then myServerCon.SmartLoginService.Logout()
            Catch ex As Exception
                eRsc.Add(String.Format("ExecuteDataTable Exception with message: myServerCon.SmartLoginService.Logout() {0}", ex.Message))
            End Try
        End Try

        Return myDT
    End Function

    ''' <summary>
    ''' Same session and error handling as ExecuteDataTable, but returns the whole DataSet that the
    ''' server sends back for the script.
    ''' </summary>
    Public Function ExecuteDataSet(ByRef eRsc As SmartAccErrMsgList) As DataSet
        ExecuteDataSet = Nothing
        Dim myDs As DataSet = Nothing
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName,
            SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)

            Dim Rs As New SmartAccErrMsgList
            myDs = myServerCon.DBGetDatasetFromSQL("result", GenerateScript(SQL, True), Rs)
            If Rs.Count > 0 Then eRsc.Add(Rs.Text)

            ExecuteDataSet = myDs
        Catch ex As Exception
            eRsc.Add(String.Format("ExecuteDataSet Exception with message: {0}", ex.Message))
        Finally
            Try
                If myServerCon IsNot Nothing Then myServerCon.SmartLoginService.Logout()
            Catch ex As Exception
                eRsc.Add(String.Format("ExecuteDataSet Exception with message: myServerCon.SmartLoginService.Logout() {0}", ex.Message))
            End Try
        End Try

        Return myDs
    End Function

End Class
