Imports System.Data.Sql

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class cli20040SetupWizard
    Inherits SmartIMSClientSocket.smartScreenBase

    'Required by the Windows Form Designer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
