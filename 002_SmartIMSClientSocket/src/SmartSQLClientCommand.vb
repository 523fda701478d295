Option Strict On
Option Explicit On

Imports System.Globalization
Imports SmartAccLibrary

''' <summary>
''' Support SQL Script with parameters
''' </summary>
Public Class SmartSQLClientCommand


    ''' <summary>
    ''' Optional table the caller can attach; nothing in this class reads or writes it beyond the
    ''' property.
    ''' </summary>
    Private FDtMaster As DataTable
    ''' <summary>
    ''' One row per placeholder occurrence found in SQL, with columns ParameterName, Type (the
    ''' character after EndChar) and Value (the literal SQL text to splice in, or null until a
    ''' SetParameter call fills it).
    ''' </summary>
    Private FDtParameter As DataTable
    Private FSQL As String
    ''' <summary>
    ''' Working buffer that GenerateScript seeds and each Replace call edits in place, so the two
    ''' must run in that order on one instance.
    ''' </summary>
    Private FGeneratedScript As String
    Private FStartChar As Char
    Private FEndChar As Char


    Public Property DtMaster As DataTable
        Get
            Return FDtMaster
        End Get
        Set(ByVal value As DataTable)
            FDtMaster = value
        End Set
    End Property

    Public Property SQL As String
        Get
            Return FSQL
        End Get
        Set(ByVal Value As String)
            ' Assigning SQL rebuilds the parameter list: old rows and any values already set are
            ' discarded, so SetParameter must be called after the last SQL assignment.
            FSQL = Value

            Me.DtParameter.Rows.Clear()
            Me.ParseParameters(Me.SQL, Me.StartChar, Me.EndChar)
        End Set
    End Property

    ''' <summary>
    ''' Holds the result of the most recent GenerateScript call.
    ''' </summary>
    Private Property GeneratedScript As String
        Get
            Return FGeneratedScript
        End Get
        Set(ByVal value As String)
            FGeneratedScript = value
        End Set
    End Property

    Public Property DtParameter As DataTable
        Get
            Return FDtParameter
        End Get
        Set(ByVal value As DataTable)
            FDtParameter = value
        End Set
    End Property

    Public Property StartChar() As Char
        Get
            Return FStartChar
        End Get
        Set(ByVal value As Char)
            FStartChar = value
        End Set
    End Property

    Public Property EndChar() As Char
        Get
            Return FEndChar
        End Get
        Set(ByVal value As Char)
            FEndChar = value
        End Set
    End Property

    Public Sub New(ByVal sSql As String)
        ' The delimiters and the parameter table are set up before SQL is assigned because the SQL
        ' setter clears DtParameter and parses with StartChar and EndChar.
        Me.StartChar = "@"c
        Me.EndChar = "#"c

        Me.DtParameter = New DataTable("sqlParameter")
        With Me.DtParameter
            .Columns.Add("ParameterName", GetType(String))
            .Columns.Add("Type", GetType(Char))
            .Columns.Add("Value", GetType(String))
        End With

        Me.SQL = sSql
    End Sub

    Private Sub ParseParameters(ByVal SqlString As String, ByVal startChar As Char, ByVal endChar As Char)
        Dim ParamFinal As String = ""
        Dim len As Integer = SqlString.Length

        Dim i, j, idxsc, idxec As Integer
        Dim paramType As Char

        Try
            For i = 0 To len - 1
                Dim subSql As String = SqlString.Substring(i, 1)
                If SqlString.Substring(i, 1) = startChar Then
                    idxsc = i
                    idxec = -1
                    For j = i + 1 To len - 1
                        If SqlString.Substring(j, 1) = startChar Then Exit For
                        If SqlString.Substring(j, 1) = endChar Then
                            idxec = j
                            paramType = CChar(SqlString.Substring(j + 1, 1))
                            Exit For
                        End If
                    Next
                    ' Every occurrence gets its own row, including repeats of the same name, so
                    ' GenerateScript replaces each occurrence once.
                    If idxec <> -1 Then
                        ParamFinal = SqlString.Substring(idxsc + 1, idxec - (idxsc + 1))
                        SetParameterName(ParamFinal, paramType)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, SqlString), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row with a null Value; errors are shown in a message box rather than raised.
    ''' </summary>
    Private Sub SetParameterName(ByVal parameterName As String, ByVal parameterType As Char)
        Try
            With Me.DtParameter
                Dim drn As DataRow = .NewRow
                drn("ParameterName") = parameterName
                drn("Type") = parameterType
                .Rows.Add(drn)
            End With
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Splices in the value for one occurrence of the given parameter, then stops. It finds the
    ''' first placeholder in the script; if the stored name differs, scanning goes on to the next
    ''' placeholder. If no row with that name has a value, the loop ends at the first placeholder
    ''' found, so unset parameters stay in the text unchanged. Positions come from tempSql, which
    ''' matches GeneratedScript only until the first edit, so the loop must exit right after
    ''' editing.
    ''' </summary>
    Private Sub Replace(ByVal ParameterName As String)
        Dim tempSql As String = Me.GeneratedScript
        Dim ParamFinal As String = ""
        Dim len As Integer = tempSql.Length

        Try
            Dim i, j, idxsc, idxec As Integer
            Dim paramType As Char
            For i = 0 To len - 1
                Dim subSql As String = tempSql.Substring(i, 1)
                If tempSql.Substring(i, 1) = Me.StartChar Then
                    idxsc = i
                    idxec = -1
                    For j = i + 1 To len - 1
                        If tempSql.Substring(j, 1) = Me.StartChar Then Exit For
                        If tempSql.Substring(j, 1) = Me.EndChar Then
                            idxec = j
                            paramType = CChar(tempSql.Substring(j + 1, 1))
                            Exit For
                        End If
                    Next
                    If idxec <> -1 Then
                        ParamFinal = tempSql.Substring(idxsc + 1, idxec - (idxsc + 1))
                        Dim drs As DataRow()
                        ' Select returns rows in table order, and SetParameter only fills the
                        ' first row with a name, so a repeated name always resolves to that first
                        ' row's value.
                        Dim filter As String = String.Format("ParameterName='{0}' And Value Is Not Null", ParameterName)
                        drs = Me.DtParameter.Select(filter)

                        If drs.Length > 0 Then
                            ' An empty value is treated like an unset one, and the placeholder is
                            ' left as is.
                            If drs(0)("Value").ToString <> "" And drs(0)("ParameterName").ToString = ParamFinal Then
                                ' Insertion comes before removal so that idxec + 2, just past the
                                ' type letter, is still correct. For "id=@Id#n" with value "5":
                                ' idxsc=3 and idxec=6, "5" goes in at index 8, then the five
                                ' characters "@Id#n" starting at index 3 are removed, leaving
                                ' "id=5".
                                Me.GeneratedScript = Me.GeneratedScript.Insert(idxec + 2, CStr(drs(0)("Value")))
                                Me.GeneratedScript = Me.GeneratedScript.Remove(idxsc, idxec - idxsc + 2)
                            Else
                                Continue For
                            End If
                        End If
                        Exit For
                    End If

                End If
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, tempSql), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a string into the SQL literal for the first row with this name. s/S and unknown types
    ''' give a quoted string with apostrophes doubled. n/N gives an unquoted invariant-culture
    ''' number. d/D and t/T parse the text as a date in the current culture and quote it as
    ''' "yyyy-MM-dd" or "yyyy-MM-dd HH:mm:ss". Parse failures and unknown names are reported in a
    ''' message box, and the value is not set.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As String)
        Try
            Dim drs As DataRow()
            Dim filter As String = String.Format("ParameterName='{0}'", ParamName)
            drs = Me.DtParameter.Select(filter)
            If drs.Length > 0 Then
                Dim paramValueEscaped As String = ParamValue.Replace("'", "''")
                Select Case drs(0)("Type").ToString
                    Case "s", "S"
                        drs(0)("value") = String.Format("'{0}'", paramValueEscaped)
                    Case "n", "N"
                        ' Uses the raw value because numbers are written unquoted, and the parse
                        ' rejects anything that is not numeric.
                        drs(0)("value") = ToSqlNumber(ParamValue)
                    Case "d", "D"
                        Dim dt As New DateTime
                        dt = Date.Parse(paramValueEscaped)
                        drs(0)("value") = String.Format("'{0}'", dt.ToString("yyyy-MM-dd"))
                    Case "t", "T"
                        Dim dt As New DateTime
                        dt = Date.Parse(paramValueEscaped)
                        drs(0)("value") = String.Format("'{0}'", dt.ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        drs(0)("value") = String.Format("'{0}'", paramValueEscaped)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same type dispatch for a Date: d/t give fixed-format quoted literals, and s or unknown types
    ''' quote the date's default current-culture text.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Date)
        Try
            Dim drs As DataRow()
            Dim filter As String = String.Format("ParameterName='{0}'", ParamName)
            drs = Me.DtParameter.Select(filter)
            If drs.Length > 0 Then
                Select Case drs(0)("Type").ToString
                    Case "s", "S"
                        drs(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        drs(0)("value") = ParamValue
                    Case "d", "D"
                        drs(0)("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd"))
                    Case "t", "T"
                        drs(0)("value") = String.Format("'{0}'", ParamValue.ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        drs(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' For d/t types the integer is read as an OLE Automation date serial, a whole number of days,
    ''' so the time part is always midnight.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Integer)
        Try
            Dim drs As DataRow()
            Dim filter As String = String.Format("ParameterName='{0}'", ParamName)
            drs = Me.DtParameter.Select(filter)
            If drs.Length > 0 Then
                Select Case drs(0)("Type").ToString
                    Case "s", "S"
                        drs(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        ' The Value column is typed String, so the integer is stored as its text.
                        drs(0)("value") = ParamValue
                    Case "d", "D"
                        drs(0)("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd"))
                    Case "t", "T"
                        drs(0)("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        drs(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command.{1}{1}{2}", ParamName, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, Me.SQL), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' For d/t types the double is an OLE Automation date serial, so its fractional part becomes
    ''' the time of day, e.g. 0.5 gives 12:00:00. For n/N it is written with the invariant culture
    ''' so the decimal separator is always a period.
    ''' </summary>
    Public Sub SetParameter(ByVal ParamName As String, ByVal ParamValue As Double)
        Try
            Dim drs As DataRow()
            Dim filter As String = String.Format("ParameterName='{0}'", ParamName)
            drs = Me.DtParameter.Select(filter)
            If drs.Length > 0 Then
                Select Case drs(0)("Type").ToString
                    Case "s", "S"
                        drs(0)("value") = String.Format("'{0}'", ParamValue)
                    Case "n", "N"
                        drs(0)("value") = ParamValue.ToString(CultureInfo.InvariantCulture)
                    Case "d", "D"
                        drs(0)("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd"))
                    Case "t", "T"
                        drs(0)("value") = String.Format("'{0}'", DateTime.FromOADate(ParamValue).ToString("yyyy-MM-dd HH:mm:ss"))
                    Case Else
                        drs(0)("value") = String.Format("'{0}'", ParamValue)
                End Select
            Else
                ' Unlike the other overloads, this one's messages do not include the SQL text.
                MessageBox.Show(String.Format("Parameter {0} is not exists in the command ", ParamName), "Command Error ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("Exception with message: " & ex.Message, "Command Error ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Normalises a numeric string to invariant format, e.g. "1e3" gives "1000" and "2.50" stays
    ''' "2.50". Null or empty comes back unchanged, so Replace later skips it. Invalid text throws
    ''' and is caught by the calling SetParameter.
    ''' </summary>
    Private Shared Function ToSqlNumber(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        Dim number As Decimal = Decimal.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture)
        Return number.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Starts from the given text and calls Replace once per parameter row, so n rows can fill at
    ''' most n placeholders. Each execute method passes SQL here and sends the result as literal SQL
    ''' text.
    ''' </summary>
    Public Function GenerateScript(ByVal sqlstr As String) As String
        Me.GeneratedScript = sqlstr
        Try
            For Each drp As DataRow In Me.DtParameter.Rows
                Replace(CStr(drp("ParameterName")))
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("Exception with message: {0}{1}{1}{2}",
                                          ex.Message, vbCrLf, sqlstr), "Command Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Me.GeneratedScript
    End Function

    Public Sub ExecuteNonQueryCommand()
        Try
            Dim eRsc As New SmartAccErrMsgList
            ' A non-empty error list from the client is turned into an exception, so both client
            ' errors and transport failures reach the same message box.
            eRsc = SmartSQLClient.Instance().ExecuteNonQuery(Me.GenerateScript(Me.SQL))
            If eRsc.Count > 0 Then
                Throw New Exception(eRsc.Text)
            End If

        Catch ex As Exception
            MessageBox.Show("Exception with message: " & ex.Message, "Error ExecuteNonQueryCommand", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same as ExecuteNonQueryCommand, but exceptions, including those built from the client's
    ''' error list, go to the caller instead of a message box.
    ''' </summary>
    Public Sub ExecuteNonQueryCommandWithoutTry()

        Dim eRsc As New SmartAccErrMsgList
        eRsc = SmartSQLClient.Instance().ExecuteNonQuery(Me.GenerateScript(Me.SQL))
        If eRsc.Count > 0 Then
            Throw New Exception(eRsc.Text)
        End If

    End Sub

    ''' <summary>
    ''' strErrorMessage is only written when something fails, so the caller should clear it before
    ''' the call and test it afterwards.
    ''' </summary>
    Public Sub ExecuteNonQueryCommand(ByRef strErrorMessage As String)
        Try
            Dim eRsc As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQuery(Me.GenerateScript(Me.SQL))
            If eRsc IsNot Nothing AndAlso eRsc.Count > 0 Then
                strErrorMessage = eRsc.Text
            End If
        Catch ex As Exception
            strErrorMessage = String.Format("Exception with message: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Blocks on the asynchronous client call via Result and appends any error text to the caller's
    ''' list, which must already be an instance. Faults from Result arrive wrapped in an
    ''' AggregateException, whose message is what gets recorded.
    ''' </summary>
    Public Sub ExecuteNonQueryCommand(ByRef eRsc As SmartAccErrMsgList)
        Try
            Dim eRscWS As New SmartAccErrMsgList
            eRscWS = SmartSQLClient.Instance().ExecuteNonQueryAsync(Me.GenerateScript(Me.SQL)).Result
            If eRscWS.Count > 0 Then
                eRsc.Add(eRscWS.Text)
            End If
        Catch ex As Exception
            eRsc.Add(String.Format("ExecuteDataTable Exception with message: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this waits on Result exactly like the ByRef list overload of
    ''' ExecuteNonQueryCommand and returns only after the command completes.
    ''' </summary>
    Public Sub ExecuteNonQueryCommandAsync(ByRef eRsc As SmartAccErrMsgList)
        Try
            Dim eRscWS As New SmartAccErrMsgList
            eRscWS = SmartSQLClient.Instance().ExecuteNonQueryAsync(Me.GenerateScript(Me.SQL)).Result
            If eRscWS.Count > 0 Then
                eRsc.Add(eRscWS.Text)
            End If

        Catch ex As Exception
            eRsc.Add("ExecuteDataTable Exception with message: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Blocks until the query finishes; on any exception it shows a message box and returns
    ''' Nothing, so callers must check the result.
    ''' </summary>
    Public Function ExecuteDataTable() As DataTable
        Dim resdt As DataTable = Nothing
        Try
            resdt = SmartSQLClient.Instance().ExecuteDataTableAsync(Me.GenerateScript(Me.SQL)).Result
        Catch ex As Exception
            MessageBox.Show("Exception with message: " & ex.Message, "Error ExecuteDataTable", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return resdt
    End Function

    ''' <summary>
    ''' Returns Nothing on failure and records the message in the caller's list instead of showing
    ''' it.
    ''' </summary>
    Public Function ExecuteDataTable(ByRef eRsc As SmartAccErrMsgList) As DataTable
        Dim resdt As DataTable = Nothing
        Try
            resdt = SmartSQLClient.Instance().ExecuteDataTableAsync(Me.GenerateScript(Me.SQL)).Result
        Catch ex As Exception
            eRsc.Add("ExecuteDataTable Exception with message: " & ex.Message)
        End Try
        Return resdt
    End Function

End Class
