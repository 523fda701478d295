Imports System.Collections.Specialized

Public Class SmartAccErrMsgList
    Inherits StringCollection

#Region "Properties"

    Public ReadOnly Property Text() As String
        Get
            ' With no messages the array has length zero, so Text gives an empty string.
            Dim lvMessages(Me.Count - 1) As String
            Me.CopyTo(lvMessages, 0)
            Return String.Join(vbCrLf, lvMessages)
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' With no arguments the text is added unformatted, so braces in it need no escaping; with
    ''' arguments it goes through String.Format.
    ''' </summary>
    Public Sub AddFmt(ByVal vFormat As String, ByVal ParamArray vArgs() As Object)
        If vArgs.Length = 0 Then
            Me.Add(vFormat)
        Else
            Me.Add(String.Format(vFormat, vArgs))
        End If
    End Sub

#End Region

End Class
