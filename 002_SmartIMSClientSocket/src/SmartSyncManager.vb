''' <summary>
''' Keeps the settings of a synchronisation run as plain properties: download-all, auto-sync and its
''' interval, method, status and a transaction ID. Method and status are stored as strings, and the
''' two shared functions produce those strings from their enums. DoIt calls BeforeDoIt and then
''' AfterDoIt, in that order.
''' </summary>
Public Class SmartSyncManager
    Public Enum SynchronizeMethodEnum
        ManualDownload = 1
        ManualUpload = 2
        Automatic = 3
    End Enum
    Public Enum SynchronizeStatusEnum
        Processing = 1
        Success = 2
        Failure = 3
    End Enum

    Private FTransactionID As String
    Private FIsDownloadAll As Boolean
    Private FIsAutoSync As Boolean
    Private FAutoSyncInMinute As Double
    ''' <summary>
    ''' Holds display text such as "Manual Download" rather than the enum, so it cannot be parsed
    ''' back into SynchronizeMethodEnum by name.
    ''' </summary>
    Private FSynchronizeMethod As String
    Private FSynchronizeStatus As String
#Region "Public Properties"
    Public Property IsDownloadAll As Boolean
        Get
            Return FIsDownloadAll
        End Get
        Set(value As Boolean)
            FIsDownloadAll = value
        End Set
    End Property
    Public Property IsAutoSync As Boolean
        Get
            Return FIsAutoSync
        End Get
        Set(value As Boolean)
            FIsAutoSync = value
        End Set
    End Property
    Public Property AutoSyncInMinute As Double
        Get
            Return FAutoSyncInMinute
        End Get
        Set(value As Double)
            FAutoSyncInMinute = value
        End Set
    End Property
    Public Property SynchronizeMethod As String
        Get
            Return FSynchronizeMethod
        End Get
        Set(value As String)
            FSynchronizeMethod = value
        End Set
    End Property
    Public Property SynchronizeStatus As String
        Get
            Return FSynchronizeStatus
        End Get
        Set(value As String)
            FSynchronizeStatus = value
        End Set
    End Property
    Public Property TransactionID As String
        Get
            Return FTransactionID
        End Get
        Set(value As String)
            FTransactionID = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' No status member is 0, so an unassigned enum variable holds 0 and takes Case Else, returning
    ''' "Processing"; so does any other undefined value, such as 7.
    ''' </summary>
    Public Shared Function GetSynchronizeStatusName(ByVal enumSynchronizeStatus As SynchronizeStatusEnum) As String
        Select enumSynchronizeStatus
            Case SynchronizeStatusEnum.Processing : Return "Processing"
            Case SynchronizeStatusEnum.Success : Return "Success"
            Case SynchronizeStatusEnum.Failure : Return "Failure"
            Case Else : Return "Processing"
        End Select
    End Function

    ''' <summary>
    ''' An unassigned value (0) or any undefined number returns "Automatic". The two manual names
    ''' contain a space, unlike their enum members.
    ''' </summary>
    Public Shared Function GetSynchronizeMethodName(ByVal enumSynchronizeMethod As SynchronizeMethodEnum) As String
        Select enumSynchronizeMethod
            Case SynchronizeMethodEnum.ManualDownload : Return "Manual Download"
            Case SynchronizeMethodEnum.ManualUpload : Return "Manual Upload"
            Case SynchronizeMethodEnum.Automatic : Return "Automatic"
            Case Else : Return "Automatic"
        End Select
    End Function
    Private Sub BeforeDoIt()

    End Sub

    Public Sub DoIt()
        BeforeDoIt()
        AfterDoIt()
    End Sub

    ''' <summary>
    ''' AfterDoIt is Public, so callers can run it on its own, while BeforeDoIt is reachable only
    ''' through DoIt.
    ''' </summary>
    Public Sub AfterDoIt()

    End Sub

End Class
