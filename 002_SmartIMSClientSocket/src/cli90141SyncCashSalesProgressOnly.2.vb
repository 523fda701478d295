''' <summary>
''' Overrides StartProcess only to call the base implementation, adding no steps of its own.
''' </summary>
Public Class cli90141SyncCashSalesProgressOnly

    Protected Overrides Sub StartProcess()
        MyBase.StartProcess()


    End Sub


End Class
