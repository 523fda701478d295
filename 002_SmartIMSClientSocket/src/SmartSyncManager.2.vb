''' <summary>
''' SmartSyncManager holds the settings of a synchronisation request: download-all, auto sync with
''' its interval in minutes, method, status and a transaction ID. Method and status are stored as
''' plain strings. The shared Get...Name functions turn the status and method enums into display
''' text that these string properties can hold. DoIt always calls BeforeDoIt first and AfterDoIt
''' second.
''' </summary>
Public Class SmartSyncManager
#Region "declare variable"
  Private FTransactionID As String
  Private FIsDownloadAll As Boolean
  Private FIsAutoSync As Boolean
  ''' <summary>
  ''' A Double, so an interval can be a fraction of a minute.
  ''' </summary>
  Private FAutoSyncInMinute As Double
  Private FSynchronizeMethod As String
  Private FSynchronizeStatus As String
  '-------------------------------------------------------
  Public Enum SynchronizeStatusEnum
    Processing = 1
    Success = 2
    Failure = 3
  End Enum
  ''' <summary>
  ''' Unlisted values, such as 0, map to "Processing", the same text as Processing itself.
  ''' </summary>
  Public Shared Function GetSynchronizeStatusName(enumSynchronizeStatus As SynchronizeStatusEnum) As String
    Select Case enumSynchronizeStatus
      Case SynchronizeStatusEnum.Processing
        GetSynchronizeStatusName = "Processing"
      Case SynchronizeStatusEnum.Success
        GetSynchronizeStatusName = "Success"
      Case SynchronizeStatusEnum.Failure
        GetSynchronizeStatusName = "Failure"
      Case Else
        GetSynchronizeStatusName = "Processing"
    End Select
  End Function
  Public Enum SynchronizeMethodEnum
    ManualDownload = 1
    ManualUpload = 2
    Automatic = 3
  End Enum
  ''' <summary>
  ''' Unlisted values, such as 0, fall back to "Automatic". The two manual methods map to text with
  ''' a space, for example "Manual Download".
  ''' </summary>
  Public Shared Function GetSynchronizeMethodName(enumSynchronizeMethod As SynchronizeMethodEnum) As String
    Select Case enumSynchronizeMethod
      Case SynchronizeMethodEnum.ManualDownload
        GetSynchronizeMethodName = "Manual Download"
      Case SynchronizeMethodEnum.ManualUpload
        GetSynchronizeMethodName = "Manual Upload"
      Case SynchronizeMethodEnum.Automatic
        GetSynchronizeMethodName = "Automatic"
      Case Else
        GetSynchronizeMethodName = "Automatic"
    End Select
  End Function

#End Region

#Region "properties declare"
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

#Region "declare function"

  Private Sub BeforeDoIt()
  End Sub
  '------------------------------------------
  Public Sub DoIt()
    Call BeforeDoIt()
    Call AfterDoIt()
  End Sub

  ''' <summary>
  ''' Public, unlike BeforeDoIt, so callers can also run it outside DoIt.
  ''' </summary>
  Public Sub AfterDoIt()
  End Sub

#End Region

End Class
