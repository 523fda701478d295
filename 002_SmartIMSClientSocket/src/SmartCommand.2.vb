Imports SmartAccLibrary

Public Class SmartCommand

    Public Property DtMaster As DataTable
        Get
            Return FDtMaster
        End Get
        Set(ByVal value As DataTable)
            FDtMaster = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning the SQL text clears the parameter table and re-reads the placeholders from the new
    ''' text, so any values set before the assignment are lost; assign SQL first and call
    ''' SetParameter afterwards.
    ''' </summary>
    Public Property SQL As String
        Set(ByVal value As String)
            FSQL = value
            ' Rows from the previous SQL text would otherwise remain and be matched against
            ' placeholders that no longer exist.
            DtParameter.Rows.Clear()
            Call ParseParameters(SQL, StartChar, EndChar)
        End Set
        Get
            Return FSQL
        End Get
    End Property
    ''' <summary>
    ''' Holds the working copy of the text while GenerateScript runs; Replace reads it and rewrites
    ''' it once per substitution.
    ''' </summary>
    Private Property GeneratedScript As String
        Set(ByVal value As String)
            FGeneratedScript = value
        End Set
        Get
            Return FGeneratedScript
        End Get
    End Property
    ''' <summary>
    ''' Holds one row per placeholder occurrence, with the columns ParameterName, Type (the letter
    ''' after the end character) and Value (the literal text to insert, left DBNull until a
    ''' SetParameter call fills it).
    ''' </summary>
    Public Property DtParameter As DataTable
        Get
            Return FDtParameter
        End Get
        Set(ByVal value As DataTable)
            FDtParameter = value
        End Set
    End Property
    Public Property StartChar As Char
        Get
            Return FStartChar
        End Get
        Set(ByVal value As Char)
            FStartChar = value
        End Set
    End Property
    Public Property EndChar As Char
        Get
            Return FEndChar
        End Get
        Set(ByVal value As Char)
            FEndChar = value
        End Set
    End Property
    ''' <summary>
    ''' The markers and the table schema are set up before SQL is assigned, because the SQL setter
    ''' clears DtParameter and calls ParseParameters with StartChar and EndChar.
    ''' </summary>
    Public Sub New(ByVal sSql As String)
        StartChar = "@"c
        EndChar = "#"c
        DtParameter = New DataTable("sqlParameter")
        With DtParameter
            .Columns.Add("ParameterName", GetType(String))
            .Columns.Add("Type", GetType(Char))
            .Columns.Add("Value", GetType(String))
        End With
        SQL = sSql
    End Sub
    Private Sub ParseParameters(ByVal SqlString As String, ByVal parseStartChar As Char, ByVal parseEndChar As Char)
        Dim ParameterName As String = ""
        Dim Len As Integer = SqlString.Length
        Dim chrType As Char
        Try
            For i = 0 To Len - 1
                Dim s As String = SqlString.Substring(i, 1)
                ' Each start character is tried as the beginning of a placeholder; the outer loop
                ' keeps going from the next character whether or not a match is found.
                If SqlString.Substring(i, 1) = parseStartChar Then
                    Dim iStartChar As Integer = i
                    Dim iEndChar As Integer = -1
                    For j = i + 1 To Len - 1
                        ' Another start character before any end character means the first one
                        ' does not open a placeholder, as in "a@b@C#s", where only "C" is
                        ' recorded.
                        If SqlString.Substring(j, 1) = parseStartChar Then
                            Exit For
                        End If

                        If SqlString.Substring(j, 1) = parseEndChar Then
                            iEndChar = j
                            ' The end character must be followed by a type letter; if it is the
                            ' last character, Substring throws and the empty Catch ends the whole
                            ' scan, so later placeholders are not recorded.
                            chrType = CChar(SqlString.Substring(j + 1, 1))
                            Exit For
                        End If
                    Next
                    If iEndChar <> -1 Then
                        ' The name is the text strictly between the two markers: with "@ID#n" at
                        ' position 2, iStartChar is 2, iEndChar is 5, and Substring(3, 2) gives
                        ' "ID".
                        ParameterName = SqlString.Substring(iStartChar + 1, iEndChar - (iStartChar + 1))
                        SetParameterName(ParameterName, chrType)
                    End If
                End If
            Next
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row for a placeholder occurrence; Value is not assigned here, so it stays DBNull
    ''' until SetParameter fills it.
    ''' </summary>
    Private Sub SetParameterName(ByVal parameterName As String, ByVal parameterType As Char)
        Try
            Dim dr As DataRow = DtParameter.NewRow
            dr("ParameterName") = parameterName
            dr("Type") = parameterType
            DtParameter.Rows.Add(dr)
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Replaces at most one placeholder in GeneratedScript per call: the first one whose name
    ''' equals ParameterName, provided that name has a non-empty value. GenerateScript calls it once
    ''' per row, so a name that appears twice in the SQL has two rows and both occurrences get
    ''' replaced.
    ''' </summary>
    Private Sub Replace(ByVal ParameterName As String, Optional IsExecuteToDatabase As Boolean = False)
        ' The name is inserted into a DataTable.Select filter between single quotes, and a quote
        ' inside it would break that expression, so such names are left unreplaced.
        If ParameterName.Contains("'") = True Then
            Exit Sub
        End If
        Dim gs As String = Me.GeneratedScript
        Dim pn As String = ""
        ' The length is taken once at the start; the loop exits right after the only edit, so the
        ' shorter text is never indexed with the old length.
        Dim Len As Integer = gs.Length
        Try
            For i = 0 To Len - 1
                Dim s As String = gs.Substring(i, 1)
                If gs.Substring(i, 1) = Me.StartChar Then
                    Dim iStartChar As Integer = i
                    Dim iEndChar As Integer = -1
                    ' Looks for the end character using the same rules as ParseParameters, so
                    ' placeholders are recognised the same way in both places.
                    For j = i + 1 To Len - 1
                        If gs.Substring(j, 1) = Me.StartChar Then
                            Exit For
                        End If
                        If gs.Substring(j, 1) = Me.EndChar Then
                            iEndChar = j
                            Dim chrType As Char = gs.Substring(j + 1, 1)
                            Exit For
                        End If
                    Next
                    If iEndChar <> -1 Then
                        pn = gs.Substring(iStartChar + 1, iEndChar - (iStartChar + 1))
                        ' Rows whose Value is DBNull are filtered out, which leaves the
                        ' placeholder in the text when no value was set or a typed SetParameter
                        ' stored DBNull.
                        Dim drs() As DataRow = Me.DtParameter.[Select](String.Format("ParameterName='{0}' And Value Is Not Null", ParameterName))
                        If drs.Length > 0 Then
                            ' The value must be non-empty and the placeholder found at this
                            ' position must be the requested one; otherwise the scan moves on to
                            ' the next start character.
                            If drs(0).Item("Value").ToString <> "" _
                                And drs(0).Item("ParameterName").ToString = pn Then

                                Dim pv As String = drs(0).Item("Value")
                                ' When the script is sent to the database, a quoted literal such
                                ' as 'abc' becomes N'abc', which SQL Server reads as a Unicode
                                ' string; NULL and numeric text are left unchanged.
                                If IsExecuteToDatabase = True Then 'SQL3,SQL10 UNICODE use N' '
                                    If pv.Length > 0 Then
                                        If pv.Substring(0, 1).ToString() = "'" Then
                                            pv = "N" & pv
                                        End If
                                    End If
                                End If
                                ' The value goes in just after the type letter, and then the
                                ' placeholder in front of it is cut out. For "X=@ID#n" with value
                                ' 5: iStartChar=2, iEndChar=5, the insert at 7 gives "X=@ID#n5",
                                ' and removing 5 characters from 2 gives "X=5".
                                Me.GeneratedScript = Me.GeneratedScript.Insert(iEndChar + 2, pv)
                                Me.GeneratedScript = Me.GeneratedScript.Remove(iStartChar, iEndChar - iStartChar + 2)
                                ' One substitution per call keeps the precomputed indexes valid;
                                ' the next row for the same name handles the next occurrence.
                                Exit For
                            End If
                        Else
                            ' With no usable value for this name there is nothing to insert, so
                            ' the scan stops.
                            Exit For
                        End If
                    End If
                End If
            Next

        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Accepts any value, maps DBNull to the literal NULL, converts other values to the .NET type
    ''' that suits the parameter's type letter, and passes them on to the matching typed overload,
    ''' which does the formatting.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Object)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.Select(sqlstr)
            If drs.Length > 0 Then
                ' Only the first row with this name is updated; Replace also reads only the first
                ' row, so every occurrence of the name receives the same value.
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        If IsDBNull(ParamValue) Then
                            drs(0).Item("value") = String.Format("{0}", "NULL")
                        Else
                            ' Passing a String selects the String overload, which doubles single
                            ' quotes and wraps the value in quotes.
                            Me.SetParameter(ParamName, ParamValue.ToString)
                        End If
                    Case "n", "N" 'numeric
                        If IsDBNull(ParamValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToDecimal(ParamValue))
                        End If
                    Case "l", "L" 'long
                        If IsDBNull(ParamValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToInt64(ParamValue))
                        End If
                    Case "d", "D" 'date
                        If IsDBNull(ParamValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToDateTime(ParamValue))
                        End If
                    Case "t", "T" 'datetime
                        If IsDBNull(ParamValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToDateTime(ParamValue))
                        End If
                    Case Else
                        If IsDBNull(ParamValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            ' For an unknown type letter the value is quoted here directly, with
                            ' each single quote doubled so that O'Brien becomes 'O''Brien'.
                            drs(0).Item("value") = String.Format("'{0}'", ParamValue.ToString.Replace("'", "''"))
                        End If
                End Select
            Else
                ' A name with no row in the table is reported to the user together with the SQL
                ' text instead of being thrown.
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same dispatch as the Object overload, but the value comes from the column of the given row
    ''' that has the same name as the parameter.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As DataRow)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.[Select](sqlstr)
            If drs.Length > 0 Then
                ' The row must have a column named exactly like the parameter; otherwise the
                ' lookup throws and the empty Catch leaves the parameter unchanged.
                Dim rowValue As Object = ParamValue(ParamName)
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        If IsDBNull(rowValue) Then
                            drs(0).Item("value") = String.Format("{0}", "NULL")
                        Else
                            Me.SetParameter(ParamName, rowValue.ToString)
                        End If
                    Case "n", "N" 'numeric
                        If IsDBNull(rowValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToDecimal(rowValue))
                        End If
                    Case "l", "L" 'long
                        If IsDBNull(rowValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToInt64(rowValue))
                        End If
                    Case "d", "D" 'date
                        If IsDBNull(rowValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToDateTime(rowValue))
                        End If
                    Case "t", "T" 'datetime
                        If IsDBNull(rowValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Me.SetParameter(ParamName, Convert.ToDateTime(rowValue))
                        End If
                    Case Else
                        If IsDBNull(rowValue) Then
                            drs(0).Item("value") = "NULL"
                        Else
                            drs(0).Item("value") = String.Format("'{0}'", rowValue.ToString.Replace("'", "''"))
                        End If
                End Select
            Else
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' All typed overloads eventually write text here that Replace pastes into the SQL verbatim, so
    ''' each branch produces a complete SQL literal: quoted text, bare invariant-culture numbers,
    ''' quoted ISO dates, or NULL.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As String)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.[Select](sqlstr)
            If drs.Length > 0 Then
                ' Single quotes are doubled once, before the branches, so every quoted form below
                ' is already escaped.
                Dim tmp As String = ParamValue.Replace("'", "''")
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        drs(0).Item("value") = String.Format("'{0}'", tmp)
                    Case "n", "N" 'numeric
                        ' An empty string becomes the SQL literal NULL rather than an empty or
                        ' zero value.
                        If tmp = String.Empty Then
                            drs(0).Item("value") = "NULL"
                        ElseIf Not IsNumeric(tmp) Then
                            ' Text that is not numeric is stored as DBNull, which Replace filters
                            ' out, so the placeholder stays in the generated script.
                            drs(0).Item("value") = DBNull.Value
                        Else
                            Dim n As Decimal
                            ' The invariant parse is tried first and the current-culture CDec only
                            ' as a fallback; for example, under a comma-decimal culture "1,5"
                            ' fails the invariant parse, CDec reads 1.5, and "1.5" is written, so
                            ' the SQL always gets a dot separator.
                            If Not Decimal.TryParse(tmp, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, n) Then n = CDec(tmp)
                            drs(0).Item("value") = n.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    ' Long parameters follow the same decimal path as numeric ones, so no rounding
                    ' to a whole number happens here.
                    Case "l", "L" 'long
                        If tmp = String.Empty Then
                            drs(0).Item("value") = "NULL"
                        ElseIf Not IsNumeric(tmp) Then
                            drs(0).Item("value") = DBNull.Value
                        Else
                            Dim n As Decimal
                            If Not Decimal.TryParse(tmp, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, n) Then n = CDec(tmp)
                            drs(0).Item("value") = n.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    Case "d", "D" 'date
                        If tmp = String.Empty Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Dim d As New Date
                            ' Date.Parse reads the text in the current culture; text it cannot
                            ' parse throws, and that exception is reported by the message box in
                            ' the Catch below.
                            d = Date.Parse(tmp)
                            drs(0).Item("value") = String.Format("'{0}'", d.ToString("yyyy-MM-dd"))
                        End If
                    Case "t", "T" 'datetime
                        If tmp = String.Empty Then
                            drs(0).Item("value") = "NULL"
                        Else
                            Dim d As New Date
                            d = Date.Parse(tmp)
                            ' Dates and times are written as 'yyyy-MM-dd HH:mm:ss' with a 24-hour
                            ' clock, for example '2020-01-31 13:05:00', independent of the culture
                            ' that parsed them.
                            drs(0).Item("value") = String.Format("'{0}'", d.ToString("yyyy-MM-dd HH:mm:ss"))
                        End If
                    Case Else
                        ' Letters with no case of their own are treated as quoted strings.
                        drs(0).Item("value") = String.Format("'{0}'", tmp)
                End Select
            Else
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
            ' Of the overloads shown, only this one reports a failed conversion to the user; the
            ' others swallow exceptions silently.
            System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} could not be set.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Ex.Message), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
        End Try
    End Sub
    ''' <summary>
    ''' A date is formatted according to the parameter's type letter: d keeps only the date part and
    ''' t keeps date and time, while s and other letters quote the default current-culture text of
    ''' the value.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As DateTime)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.[Select](sqlstr)
            If drs.Length > 0 Then
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        ' String.Format uses the current culture here, so the quoted text depends
                        ' on the machine's settings.
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N" 'numeric
                        drs(0).Item("value") = ParamValue
                    Case "l", "L" 'long
                        drs(0).Item("value") = ParamValue
                    Case "d", "D" 'date
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd"))
                    Case "t", "T" 'datetime
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Whole numbers are stored bare for n and l and quoted for other letters, so for example 42
    ''' becomes '42' for an s parameter; for d and t the value is set to DBNull, which leaves the
    ''' placeholder unreplaced.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Integer)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.[Select](sqlstr)
            If drs.Length > 0 Then
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N" 'numeric
                        drs(0).Item("value") = ParamValue
                    Case "l", "L" 'long
                        drs(0).Item("value") = ParamValue
                    Case "d", "D" 'date
                        ' An integer cannot stand for a date, so DBNull is stored and Replace will
                        ' not substitute this placeholder.
                        drs(0).Item("value") = DBNull.Value
                    Case "t", "T" 'datetime
                        drs(0).Item("value") = DBNull.Value
                    Case Else
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Behaves like the Integer overload, but for 64-bit values.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Long)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.[Select](sqlstr)
            If drs.Length > 0 Then
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N" 'numeric
                        drs(0).Item("value") = ParamValue
                    Case "l", "L" 'long
                        drs(0).Item("value") = ParamValue
                    Case "d", "D" 'date
                        drs(0).Item("value") = DBNull.Value
                    Case "t", "T" 'datetime
                        drs(0).Item("value") = DBNull.Value
                    Case Else
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Numbers for n and l are written with the invariant culture, so 2.5 stays "2.5" in every
    ''' locale; the quoted s form uses the current culture.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Double)
        Try
            Dim sqlstr As String = String.Format("ParameterName='{0}'", ParamName)
            Dim drs() As DataRow = Me.DtParameter.[Select](sqlstr)
            If drs.Length > 0 Then
                Select Case drs(0).Item("Type").ToString
                    Case "s", "S" 'string
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N" 'numeric
                        ' The invariant culture keeps a dot as the decimal separator in the SQL
                        ' text.
                        drs(0).Item("value") = ParamValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Case "l", "L" 'long
                        drs(0).Item("value") = ParamValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Case "d", "D" 'date
                        drs(0).Item("value") = DBNull.Value
                    Case "t", "T" 'datetime
                        drs(0).Item("value") = DBNull.Value
                    Case Else
                        drs(0).Item("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                System.Windows.Forms.MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, Chr(13) & Chr(10), Me.SQL), "Command Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
            End If
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Substitutes the current parameter values into the given text instead of SQL; the
    ''' placeholders in that text are matched by name against the rows that were parsed from SQL.
    ''' </summary>
    Public Function GenerateScript(ByVal sqlstr As String, Optional IsExecuteToDatabase As Boolean = False) As String
        Me.GeneratedScript = sqlstr
        Try
            ' One Replace call per row, in row order; each call works on the script left by the
            ' previous one, which is why the shared GeneratedScript is used.
            For Each dr As DataRow In DtParameter.Rows
                Me.Replace(dr("ParameterName"), IsExecuteToDatabase)
            Next
        Catch Ex As Exception
        End Try
        Return Me.GeneratedScript
    End Function
    ''' <summary>
    ''' The usual path: substitutes parameter values into SQL and returns the result, leaving SQL
    ''' itself and the parameter rows unchanged.
    ''' </summary>
    Public Function GenerateScript(Optional IsExecuteToDatabase As Boolean = False) As String
        Me.GeneratedScript = Me.SQL
        Try
            For Each dr As DataRow In DtParameter.Rows
                Me.Replace(dr("ParameterName"), IsExecuteToDatabase)
            Next
        Catch Ex As Exception
        End Try
        Return Me.GeneratedScript
    End Function
    ''' <summary>
    ''' Opens a server connection with the stored server address and last login, runs the generated
    ''' script with Unicode string literals, and logs out in Finally on every path; errors are added
    ''' to eRsc instead of thrown, and an exception leaves the result at 0.
    ''' </summary>
    Public Function ExecuteNonQueryCommand(ByRef eRsc As SmartAccErrMsgList) As Integer
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            Dim eRscLocal As New SmartAccErrMsgList
            ' A new connection is made for each call, so nothing is kept open between commands.
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            ' Assigning to the function name sets the return value; the error list filled by the
            ' server call is kept local until it can be checked.
            ExecuteNonQueryCommand = myServerCon.DBExecuteSQL(Me.GenerateScript(Me.SQL, True), eRscLocal)
            ' The collected server errors are handed to the caller as one combined text entry.
            If eRscLocal.Count > 0 Then
                eRsc.Add(eRscLocal.Text)
            End If
        Catch Ex As Exception
            eRsc.Add(String.Format("ExecuteNonQueryCommand Exception with message: {0}", Ex.Message))
        Finally
            Try
                If Not myServerCon Is Nothing Then
                    ' Logout runs whether or not the command succeeded, and a failure here is
                    ' recorded under its own message so that it does not hide the original error.
                    myServerCon.SmartLoginService.Logout()
                End If
            Catch Ex As Exception
                eRsc.Add(String.Format("ExecuteNonQueryCommand Exception with message: myServerCon.SmartLoginService.Logout() {0}", Ex.Message))
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Sends SQL exactly as written, with no placeholder substitution, and reports errors from the
    ''' message string that the server call returns.
    ''' </summary>
    Public Function ExecuteNonQueryCommandRawSQL(ByRef eRsc As SmartAccErrMsgList) As Integer
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            Dim eRscLocal As New SmartAccErrMsgList
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            Dim strExceptionMsg As String = String.Empty
            ' An empty returned message means success; any other text is treated as one error.
            strExceptionMsg = myServerCon.DBExecuteSQLWithExceptionMsg(Me.SQL)
            If strExceptionMsg <> String.Empty Then
                eRscLocal.Add(strExceptionMsg)
            End If
            If eRscLocal.Count > 0 Then
                eRsc.Add(eRscLocal.Text)
            End If
        Catch Ex As Exception
            eRsc.Add(String.Format("ExecuteNonQueryCommand Exception with message: {0}", Ex.Message))
        Finally
            Try
                If Not myServerCon Is Nothing Then
                    myServerCon.SmartLoginService.Logout()
                End If
            Catch Ex As Exception
                eRsc.Add(String.Format("ExecuteNonQueryCommand Exception with message: myServerCon.SmartLoginService.Logout() {0}", Ex.Message))
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Runs the generated script through the same connect, execute and logout sequence as
    ''' ExecuteNonQueryCommand, but reads the rows into a table named "result".
    ''' </summary>
    Public Function ExecuteDataTable(ByRef eRsc As SmartAccErrMsgList) As DataTable
        Dim dt As DataTable = Nothing
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            Dim eRscLocal As New SmartAccErrMsgList
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            ' The script is generated with IsExecuteToDatabase True, so quoted values reach the
            ' server as N'...' literals.
            dt = myServerCon.DBGetTableFromSQL("result", Me.GenerateScript(Me.SQL, True), eRscLocal, -1)
            If eRscLocal.Count > 0 Then
                eRsc.Add(eRscLocal.Text)
            End If
        Catch Ex As Exception
            eRsc.Add(String.Format("ExecuteDataTable Exception with message: {0}", Ex.Message))
        Finally
            Try
                If Not myServerCon Is Nothing Then
                    myServerCon.SmartLoginService.Logout()
                End If
            Catch Ex As Exception
                eRsc.Add(String.Format("ExecuteDataTable Exception with message: myServerCon.SmartLoginService.Logout() {0}", Ex.Message))
            End Try
        End Try
        ' The result stays Nothing when the connection or the query throws; callers check eRsc to
        ' tell a failure apart from an empty result.
        Return dt
    End Function
    ''' <summary>
    ''' Same flow as ExecuteDataTable, but the results are returned as a DataSet.
    ''' </summary>
    Public Function ExecuteDataSet(ByRef eRsc As SmartAccErrMsgList) As DataSet
        Dim ds As DataSet = Nothing
        Dim myServerCon As SmartConnectionServerLib = Nothing
        Try
            myServerCon = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            Dim eRscLocal As New SmartAccErrMsgList
            ds = myServerCon.DBGetDatasetFromSQL("result", Me.GenerateScript(Me.SQL, True), eRscLocal)
            If eRscLocal.Count > 0 Then
                eRsc.Add(eRscLocal.Text)
            End If
        Catch Ex As Exception
            eRsc.Add(String.Format("ExecuteDataSet Exception with message: {0}", Ex.Message))
        Finally
            Try
                If Not myServerCon Is Nothing Then
                    myServerCon.SmartLoginService.Logout()
                End If
            Catch Ex As Exception
                eRsc.Add(String.Format("ExecuteDataSet Exception with message: myServerCon.SmartLoginService.Logout() {0}", Ex.Message))
            End Try
        End Try
        ' Nothing is returned when an exception occurs before the server call completes.
        Return ds
    End Function
    Private FDtMaster As DataTable
    ''' <summary>
    ''' Backing store for DtParameter, created in the constructor and refilled every time SQL is
    ''' set.
    ''' </summary>
    Private FDtParameter As DataTable
    Private FSQL As String
    ''' <summary>
    ''' Backing store for GeneratedScript, shared between GenerateScript and Replace during
    ''' substitution.
    ''' </summary>
    Private FGeneratedScript As String

    Private FStartChar As Char
    Private FEndChar As Char
End Class
