''' <summary>
''' Holds one sync task's identity, schedule and run state. The enabled and executed flags are kept
''' as strings, and the auto-run interval is in minutes, alongside the start, end and next-run times
''' and the run count.
''' </summary>
Public Class SmartSyncTask
	Public Property TaskID As String
	Public Property TaskName As String
	Public Property TaskDescription As String
    Public Property TaskNextRunDateTime As DateTime
    Public Property TaskIsExecuted As String
    Public Property TaskLog As String
    Public Property TaskStartTime As DateTime
    Public Property TaskEndTime As DateTime
    Public Property TaskIsEnabled As String
    Public Property TaskAutoRunInMinute As Integer
    Public Property TaskExecutedCount As Integer
    Public Property TaskIsRunning As Boolean
    Public Property TaskTriggerMethod As String

End Class
