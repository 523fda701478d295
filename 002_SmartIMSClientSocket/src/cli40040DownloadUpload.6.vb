' Wires a pair of buttons that switch the form's sync thread timer on or off, each sending the
' user to the sync process tab afterwards.
Option Explicit On
Option Strict On

Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports System.Net.Mail
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Data.Filtering
Imports RemObjects.SDK
Imports Newtonsoft.Json
Imports RemObjects.SDK.Server
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports Atp.FileSystem
Imports Atp.Ftp
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraBars.Alerter
Imports System.Collections.Concurrent

Partial Public Class cli40040DownloadUpload
    Inherits smartScreenBase

    Private Sub btnTimerThreadEnable_Click(sender As Object, e As EventArgs) Handles btnTimerThreadEnable.Click

        ' Passing True here and False in the disable handler sends both buttons through the same
        ' SetSyncThreadTimerEnabled call.
        Me.SetSyncThreadTimerEnabled(True)

        ' The tab switch follows the timer change in both handlers, so the user lands on the sync
        ' process page whichever button was pressed.
        Me.xtabMain.SelectedTabPage = xtpSyncProcess

    End Sub

    Private Sub btnTimerThreadDisable_Click(sender As Object, e As EventArgs) Handles btnTimerThreadDisable.Click

        Me.SetSyncThreadTimerEnabled(False)

        Me.xtabMain.SelectedTabPage = xtpSyncProcess

    End Sub

End Class
