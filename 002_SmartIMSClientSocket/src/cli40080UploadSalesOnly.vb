' Screen that uploads cash sales only. On load it writes the integration type and client socket ID
' into the local SysSetting table, then reads this socket's sync settings into a DataTable shared
' by the two sync control base classes. The embedded sync control is enabled only when all four
' compatibility flags on cli00000 are true. The upload button sets that control's next run time to
' now and switches to the process tab. If the settings cannot be loaded, the form closes itself
' asynchronously.
Imports System
Imports System.Windows.Forms
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports SmartIMSClientSocket.PC90Repository
Imports SmartIMSClientSocket.PC90Types
Imports SmartIMSClientSocket.SmartFileLogger
Imports SmartIMSClientSocket.SmartSQLClientCommand
Imports SmartIMSClientSocket.SmartSyncControlBase
Imports SmartIMSClientSocket.StartUpEnvironment

Partial Public Class cli40080UploadSalesOnly
    Inherits smartScreenBase

    ''' <summary>
    ''' Set to True only in Shown and back to False in the constructor and FormClosing, so it reads
    ''' True only between the form first appearing and its closing.
    ''' </summary>
    Property IsFormOpened As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        IsFormOpened = False
    End Sub

    Private Sub cli40080UploadSalesOnly_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs even in design mode, unlike the sync setup below.
        Me.UpdateBackEndIntegration()

        If DesignMode = False Then
            Me.InitSynchronize()

            SmartFileLogger.Instance().WriteToLog("Form Load", "Download/Upload Screen")
        End If

        ' Settings editing starts disabled whether or not sync was enabled above.
        Me.SetSettingEnable(False)
    End Sub

    Private Sub UpdateBackEndIntegration()
        Try
            ' With no WHERE clause, every SysSetting row gets the socket ID typed on cli00000. A
            ' failure is only logged, so loading carries on.
            Dim objSQLSetting As New SmartSQLClientCommand("Update SysSetting Set BackEndIntegrationType='DYNAMOD', AcClientSocketID=@AcClientSocketID#s ")
            objSQLSetting.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            objSQLSetting.ExecuteNonQueryCommand()
        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog(String.Format("Failed to update SysSetting at POS DB. {0}", ex.Message), "UpdateBackEndIntegration")
        End Try
    End Sub

    Private Sub InitSynchronize()
        ' Lets pending window messages be handled before the blocking query.
        Application.DoEvents()

        Try
            Dim lx_ErrMsgList As New SmartAccErrMsgList()
            Dim objSQLSetting As New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled," & _
            "a.AcClientSocketSyncID FROM AcClientSocketSyncAs a WHERE a.AcClientSocketID = @AcClientSocketID#s")

            objSQLSetting.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            Dim dtSetting As DataTable = objSQLSetting.ExecuteDataTable(lx_ErrMsgList)

            ' Query errors come back in the list rather than as exceptions. Throwing here sends
            ' control to the catch block, which closes the form.
            If lx_ErrMsgList.Count > 0 Then
                Dim message As String = String.Format("Failed to load AcClientSocketSyncAs from DynaMod. {0}", lx_ErrMsgList.Text)
                SmartFileLogger.Instance().WriteToLog(message, "InitSynchronize")
                Throw New ApplicationException(String.Format("Exception Occured: {0}", lx_ErrMsgList.Text))
            Else
                ' Both shared fields point to the same DataTable instance, so the primary key set
                ' below applies to both.
                SmartSyncControlBase.dtSetting = dtSetting
                SmartSyncControlBaseUploadOnly.dtSetting = dtSetting

                ' Keys the table by AcClientSocketSyncID. This is skipped when the table is
                ' Nothing or already has a key.
                If SmartSyncControlBase.dtSetting IsNot Nothing AndAlso SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0 Then
                    SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
                End If

                If lx_ErrMsgList.Count > 0 Then
                    Dim message As String = String.Format("Failed to load AcClientSocketSyncAs from DynaMod. {0}", lx_ErrMsgList.Text)
                    SmartFileLogger.Instance().WriteToLog(message, "InitSynchronize")
                    Throw New ApplicationException(String.Format("Exception Occured: {0}", lx_ErrMsgList.Text))
                Else
                    ' Uses non-short-circuit And, so all four flags are read. Any single False
                    ' disables every sync control.
                    If cli00000.bIsClientSocketCompatibleWithDynaMod And cli00000.bIsClientSocketCompatibleWithPOS And
                        cli00000.bIsDynaModCompatibleWithClientSocket And cli00000.bIsPOSCompatibleWithClientSocket Then
                        Me.DoSyncControlSetEnabled(True)
                        Me.myCli90140SyncCashSales.LoadSetting()
                    Else
                        Me.DoSyncControlSetEnabled(False)
                    End If
                End If
            End If
        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog(String.Format("Failed to load AcClientSocketSyncAs from DynaMod. Exception thrown: {0}", ex.Message), "InitSynchronize")
            cli00000.lblConnectDatabase.Visible = True

            Try
                ' Queues Close to run after the Load handler returns instead of closing from
                ' inside it. If queuing fails, the error is only logged and the form stays open.
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Catch ex2 As Exception
                SmartFileLogger.Instance().WriteToLog(String.Format("Failed of Me.BeginInvoke(New MethodInvoker(AddressOf Close)). Exception thrown: {0}", ex2.Message), "InitSynchronize")
            End Try
        End Try
    End Sub

    Private Sub DoSyncControlSetEnabled(paramEnabled As Boolean)
        ' When disabling, the year-3000 next run time keeps a scheduled run from coming due.
        Dim myFutureDate As New Date(3000, 1, 1)

        btnProcessAllUpdates.Enabled = paramEnabled
        btnProcessAllUpload.Enabled = paramEnabled

        With myCli90140SyncCashSales
            .Enabled = paramEnabled
            .btnUpload.Enabled = paramEnabled
            .btnProcessState.Enabled = paramEnabled
            .txtSyncAutoRunInMinute.Enabled = paramEnabled

            If paramEnabled = False Then
                .ProcessNextRunTime = myFutureDate
            End If
        End With
    End Sub

    Private Sub ProcessAllUploadsNow()
        With myCli90140SyncCashSales
            .ProcessIsDownloadAll = False
            ' Marks the run as an upload and moves its next run time to the current moment, the
            ' opposite of the far-future date set when controls are disabled.
            .ProcessNextRunTime = Now
        End With
    End Sub

    Private Sub ProcessAllUpdatesNow()
    End Sub

    Private Sub btnProcessAllUpdates_Click(sender As Object, e As EventArgs) Handles btnProcessAllUpdates.Click
        Me.ProcessAllUpdatesNow()

        ' Switches to the process tab so the run's progress is visible.
        xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    Private Sub btnProcessAllUpload_Click(sender As Object, e As EventArgs) Handles btnProcessAllUpload.Click
        Me.ProcessAllUploadsNow()

        xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    Private Sub cli40080UploadSalesOnly_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        IsFormOpened = True
        SmartFileLogger.Instance().WriteToLog("Form Shown", "Download/Upload Screen")
    End Sub

    Private Sub cli40080UploadSalesOnly_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        IsFormOpened = False
    End Sub

    ''' <summary>
    ''' Public entry point that passes the flag to the sync control. Failures are logged and not
    ''' rethrown.
    ''' </summary>
    Public Sub SetSettingEnable(IsEnable As Boolean)
        Try
            myCli90140SyncCashSales.SetSettingEnable(IsEnable)
        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog(String.Format("Failed. {0}", ex.Message), "SetSettingEnable")
        End Try
    End Sub

End Class
