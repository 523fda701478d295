''' <summary>
''' Holds the state of one scheduled sync task as plain read-write properties, each backed by its
''' own private field with no validation or change notification. Identity and description sit beside
''' scheduling values (next run time, auto-run interval in minutes, trigger method) and run-tracking
''' values (start and end time, executed count, running flag, log text). Enabled and executed flags
''' are kept as strings while the running flag is a Boolean, so callers compare those two against
''' whatever text values they store. Unset Date properties hold the Date default and unset Integer
''' ones hold zero until assigned.
''' </summary>
Public Class SmartSyncTask
    Private _TaskID As String
    Private _TaskName As String
    Private _TaskDescription As String
    Private _TaskNextRunDateTime As Date
    Private _TaskIsExecuted As String
    Private _TaskLog As String
    Private _TaskStartTime As Date
    Private _TaskEndTime As Date
    Private _TaskIsEnabled As String
    Private _TaskAutoRunInMinute As Integer
    Private _TaskExecutedCount As Integer
    Private _TaskIsRunning As Boolean
    Private _TaskTriggerMethod As String

    Public Property TaskID As String
        Get
            Return _TaskID
        End Get
        Set(ByVal value As String)
            _TaskID = value
        End Set
    End Property

    Public Property TaskName As String
        Get
            Return _TaskName
        End Get
        Set(ByVal value As String)
            _TaskName = value
        End Set
    End Property

    Public Property TaskDescription As String
        Get
            Return _TaskDescription
        End Get
        Set(ByVal value As String)
            _TaskDescription = value
        End Set
    End Property

    Public Property TaskNextRunDateTime As Date
        Get
            Return _TaskNextRunDateTime
        End Get
        Set(ByVal value As Date)
            _TaskNextRunDateTime = value
        End Set
    End Property

    Public Property TaskIsExecuted As String
        Get
            Return _TaskIsExecuted
        End Get
        Set(ByVal value As String)
            _TaskIsExecuted = value
        End Set
    End Property

    Public Property TaskLog As String
        Get
            Return _TaskLog
        End Get
        Set(ByVal value As String)
            _TaskLog = value
        End Set
    End Property

    Public Property TaskStartTime As Date
        Get
            Return _TaskStartTime
        End Get
        Set(ByVal value As Date)
            _TaskStartTime = value
        End Set
    End Property

    Public Property TaskEndTime As Date
        Get
            Return _TaskEndTime
        End Get
        Set(ByVal value As Date)
            _TaskEndTime = value
        End Set
    End Property

    Public Property TaskIsEnabled As String
        Get
            Return _TaskIsEnabled
        End Get
        Set(ByVal value As String)
            _TaskIsEnabled = value
        End Set
    End Property

    Public Property TaskAutoRunInMinute As Integer
        Get
            Return _TaskAutoRunInMinute
        End Get
        Set(ByVal value As Integer)
            _TaskAutoRunInMinute = value
        End Set
    End Property

    Public Property TaskExecutedCount As Integer
        Get
            Return _TaskExecutedCount
        End Get
        Set(ByVal value As Integer)
            _TaskExecutedCount = value
        End Set
    End Property

    Public Property TaskIsRunning As Boolean
        Get
            Return _TaskIsRunning
        End Get
        Set(ByVal value As Boolean)
            _TaskIsRunning = value
        End Set
    End Property

    Public Property TaskTriggerMethod As String
        Get
            Return _TaskTriggerMethod
        End Get
        Set(ByVal value As String)
            _TaskTriggerMethod = value
        End Set
    End Property
End Class
