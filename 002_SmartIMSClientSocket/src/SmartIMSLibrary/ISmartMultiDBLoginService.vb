' Declares a multi-database login service contract that extends the Data Abstract V5 login
' contract with one call returning a connection string for a given name, plus an asynchronous twin
' offering Begin/End and Task forms.
Imports System
Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Server

Namespace SmartIMSLibrary
    Public Interface ISmartMultiDBLoginService
        Inherits RemObjects.DataAbstract.Server.IMultiDbLoginServiceV5

        Function GetConnectionString(ByVal aConnectionName As String) As String

    End Interface

    Public Interface ISmartMultiDBLoginService_Async
        Inherits RemObjects.DataAbstract.Server.IMultiDbLoginServiceV5_Async

        ''' <summary>
        ''' Each Begin call is finished by passing its returned IAsyncResult to
        ''' EndGetConnectionString, which yields the string.
        ''' </summary>
        Function BeginGetConnectionString(ByVal aConnectionName As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult

        Function EndGetConnectionString(ByVal ___AsyncResult As System.IAsyncResult) As String

        ''' <summary>
        ''' Task-based alternative to the Begin/End pair.
        ''' </summary>
        Function GetConnectionStringAsync(ByVal aConnectionName As String) As System.Threading.Tasks.Task(Of String)

    End Interface
End Namespace
