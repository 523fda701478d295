''' <summary>
''' Edits a Data Abstract connection string ("MSSQL.NET?Server=...;Database=...;UserID=...;Password=...;")
''' and gives it back through buildConnectionString after OK.
''' </summary>
Public Class SmartServerSocketROConnectionDialog

    ''' <summary>
    ''' Kept when the connection string has no "?"; otherwise replaced by the text before the first
    ''' "?".
    ''' </summary>
    Private FDriverName As String = "MSSQL.NET"
    ''' <summary>
    ''' Keeps every key=value pair in input order, including keys the dialog has no box for, so
    ''' buildConnectionString writes them back; a list, not a dictionary, so a repeated key does not
    ''' throw.
    ''' </summary>
    Private FParameterList As New List(Of KeyValuePair(Of String, String))

    Public Sub New(ByVal paramConnectionString As String)
        InitializeComponent()

        Dim strParameters As String = paramConnectionString
        ' Splits at the first "?" only: "MSSQL.NET?Server=a;Database=b" gives driver "MSSQL.NET"
        ' and parameters "Server=a;Database=b"; with no "?" the whole string is parameters.
        If paramConnectionString.Contains("?") Then
            FDriverName = paramConnectionString.Substring(0, paramConnectionString.IndexOf("?"))
            strParameters = paramConnectionString.Substring(paramConnectionString.IndexOf("?") + 1)
        End If
        For Each strParameter As String In strParameters.Split(";"c)
            ' Parts with no "=" are dropped, such as the empty one after a trailing ";"; key and
            ' value split at the first "=", so "Password=a=b" keeps the value "a=b", and both are
            ' trimmed.
            If strParameter.Contains("=") Then
                FParameterList.Add(New KeyValuePair(Of String, String)(strParameter.Substring(0, strParameter.IndexOf("=")).Trim, strParameter.Substring(strParameter.IndexOf("=") + 1).Trim))
            End If
        Next

        txtDriverName.Text = FDriverName
        txtServer.Text = GetParameter("Server")
        txtDatabase.Text = GetParameter("Database")
        txtUserID.Text = GetParameter("UserID")
        txtPassword.Text = GetParameter("Password")
        ' Checked only for the value SSPI in any letter case; a value such as "True" leaves the
        ' box clear.
        chkIntegratedSecurity.Checked = GetParameter("Integrated Security").Equals("SSPI", StringComparison.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Keys match without regard to case and the first match wins when a key is repeated; an absent
    ''' key gives an empty string, so its box starts empty.
    ''' </summary>
    Private Function GetParameter(ByVal paramName As String) As String
        For Each kvp As KeyValuePair(Of String, String) In FParameterList
            If kvp.Key.Equals(paramName, StringComparison.OrdinalIgnoreCase) Then
                Return kvp.Value
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' A found key keeps its original spelling and place in the list and only its value changes; an
    ''' absent key is added at the end.
    ''' </summary>
    Private Sub SetParameter(ByVal paramName As String, ByVal paramValue As String)
        For i As Integer = 0 To FParameterList.Count - 1
            If FParameterList(i).Key.Equals(paramName, StringComparison.OrdinalIgnoreCase) Then
                FParameterList(i) = New KeyValuePair(Of String, String)(FParameterList(i).Key, paramValue)
                Return
            End If
        Next
        FParameterList.Add(New KeyValuePair(Of String, String)(paramName, paramValue))
    End Sub

    ''' <summary>
    ''' All five edited values are written back, even empty ones, e.g.
    ''' "MSSQL.NET?Server=a;Database=b;UserID=;Password=;Integrated Security=False;"; the driver
    ''' comes from txtDriverName, and a second call gives the same text because SetParameter
    ''' replaces values.
    ''' </summary>
    Public Function buildConnectionString() As String
        SetParameter("Server", txtServer.Text)
        SetParameter("Database", txtDatabase.Text)
        SetParameter("UserID", txtUserID.Text)
        SetParameter("Password", txtPassword.Text)
        SetParameter("Integrated Security", If(chkIntegratedSecurity.Checked, "SSPI", "False"))

        Dim sb As New System.Text.StringBuilder
        sb.AppendFormat("{0}?", txtDriverName.Text)
        For Each kvp As KeyValuePair(Of String, String) In FParameterList
            sb.AppendFormat("{0}={1};", kvp.Key, kvp.Value)
        Next
        Return sb.ToString
    End Function

End Class
