''' <summary>
''' Shows the log of a sync panel's last run; the panel fills mmLog before ShowDialog.
''' </summary>
Public Class cli20020ProcessLog

End Class
