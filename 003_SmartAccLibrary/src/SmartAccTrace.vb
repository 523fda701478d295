''' <summary>
''' Writes each message as one line to the trace listeners.
''' </summary>
Public Module SmartAccTrace

#Region "Methods"

    Public Sub MsgBoxTrace(ByVal vMessage As String)
        Trace.WriteLine(vMessage)
    End Sub

#End Region

End Module
