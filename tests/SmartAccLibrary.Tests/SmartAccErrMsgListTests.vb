Imports System.Collections.Specialized
Imports SmartAccLibrary

Public Class SmartAccErrMsgListTests

    <Fact>
    Public Sub CollectsMessagesAndJoinsThemOnePerLine()
        ' A new list starts with no entries, and its Text is an empty string rather than Nothing.
        Dim eRsc As New SmartAccErrMsgList
        Assert.Equal(0, eRsc.Count)
        Assert.Equal("", eRsc.Text)

        eRsc.Add("Failed to get Company ID")
        eRsc.Add("Connection was closed")

        Assert.Equal(2, eRsc.Count)
        ' Text puts vbCrLf between entries in the order they were added, with no line break after
        ' the last one.
        Assert.Equal("Failed to get Company ID" & vbCrLf & "Connection was closed", eRsc.Text)
        ' The list can be used as a StringCollection, indexed from 0 in add order.
        Dim messages As StringCollection = eRsc
        Assert.Equal("Connection was closed", messages(1))
    End Sub

    <Fact>
    Public Sub AddFmtFormatsWithArgumentsAndKeepsTextWithout()
        Dim eRsc As New SmartAccErrMsgList

        eRsc.AddFmt("Current version:{0}POS: {1}", vbCrLf, "2024.3")
        ' With no arguments AddFmt keeps the text as written, so braces such as {x} are neither
        ' parsed nor rejected.
        eRsc.AddFmt("Unexpected token {x} at 3")

        Assert.Equal("Current version:" & vbCrLf & "POS: 2024.3", eRsc(0))
        Assert.Equal("Unexpected token {x} at 3", eRsc(1))
    End Sub

End Class
