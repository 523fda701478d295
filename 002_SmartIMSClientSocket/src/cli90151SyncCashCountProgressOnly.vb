''' <summary>
''' Declares this class without adding any members, fields or behavior here.
''' </summary>
Public Class cli90151SyncCashCountProgressOnly

End Class
