' Stands in for SQL Server Management Objects (Microsoft.SqlServer.Management.Common) here: ServerConnection
' names the SQL Server instance and the login, as a System.Data.SqlClient connection string.
Imports System.Data.SqlClient

Namespace Microsoft.SqlServer.Management.Common

    Public Class ServerConnection

        Private FConnectionString As String

        Public Sub New(ByVal ServerInstance As String)
            Dim builder As New SqlConnectionStringBuilder
            builder.DataSource = ServerInstance
            builder.IntegratedSecurity = True
            FConnectionString = builder.ConnectionString
        End Sub

        Public Sub New(ByVal ServerInstance As String, ByVal Login As String, ByVal Password As String)
            Dim builder As New SqlConnectionStringBuilder
            builder.DataSource = ServerInstance
            builder.UserID = Login
            builder.Password = Password
            FConnectionString = builder.ConnectionString
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return FConnectionString
            End Get
        End Property

    End Class

End Namespace
