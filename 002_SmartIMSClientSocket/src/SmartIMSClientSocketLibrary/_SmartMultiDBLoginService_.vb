' Extends Data Abstract's multi-database login contract with one lookup of a connection string by
' connection name, and mirrors it in the asynchronous interface as a Begin/End pair and a Task
' form.
Imports RemObjects.DataAbstract.Server


Namespace SmartIMSClientSocketLibrary
  Public Interface ISmartMultiDBLoginService

    Inherits IMultiDbLoginServiceV5

    Function GetConnectionString(aConnectionName As String) As String
  End Interface

  Public Interface ISmartMultiDBLoginService_Async

    Inherits IMultiDbLoginServiceV5_Async

    Function BeginGetConnectionString(aConnectionName As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndGetConnectionString(___AsyncResult As IAsyncResult) As String
    Function GetConnectionStringAsync(aConnectionName As String) As Task(Of String)
  End Interface
End Namespace
