Imports System.Data
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports RemObjects.DataAbstract.Server
Imports SmartAccLibrary

''' <summary>
''' The setup and batch screens: what the setup wizard saves, read back the way the start reads it;
''' the support password; the syncs the batch screens queue from the settings; the .daConnections
''' file the setup writes; then the rules they rest on. Head office and POS are 127.0.0.1 ports
''' where nothing listens.
''' </summary>
<Collection("SmartIMSClientSocket settings")>
Public Class ScreenTests
    Implements IDisposable

    ''' <summary>
    ''' Public and NonPublic instance members, so reflection reaches private designer controls,
    ''' fields and event handlers; static members are not matched by these flags.
    ''' </summary>
    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly FAppDir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Byte-for-byte copy of the settings dataset file taken before any test writes to it. Dispose
    ''' writes it back, and tests compare against it to prove that nothing was saved.
    ''' </summary>
    Private ReadOnly FShippedDat As Byte()
    Private ReadOnly FConnectionsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartIMSClientSocket.daConnections")
    ''' <summary>
    ''' Stays Nothing when no connections file existed at construction. Dispose then deletes the
    ''' file instead of writing a copy back.
    ''' </summary>
    Private ReadOnly FShippedConnections As Byte()
    ''' <summary>
    ''' Head-office port for this test instance; xUnit builds a new instance for every test, so each
    ''' test gets its own port from FreePort.
    ''' </summary>
    Private ReadOnly FHeadOfficePort As Integer = FreePort()

    ''' <summary>
    ''' xUnit does not run tests in parallel when they share a collection, and both classes use the
    ''' same collection name, so this setup and Dispose never overlap with another test touching the
    ''' same settings file.
    ''' </summary>
    Public Sub New()
        ' The snapshot must come before anything else here, because the wizard and the setup code
        ' save into this same file.
        FShippedDat = File.ReadAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile)
        If File.Exists(FConnectionsFile) Then FShippedConnections = File.ReadAllBytes(FConnectionsFile)
        ' Overwrites any connections file left by an earlier run, so each test starts from the
        ' default file.
        File.Copy(Path.Combine(FAppDir, "SmartIMSClientSocket.daConnections.default"), FConnectionsFile, True)
        ' Reloads the singleton's cached properties from the file, so values saved by a previous
        ' test do not carry over.
        SmartClientEmbeddedDB.Instance.RefreshProperty()
        SmartConnectionLib.ResetInstance(String.Format("http://127.0.0.1:{0}/bin", FHeadOfficePort), "SmartIMSService", True)
    End Sub

    ''' <summary>
    ''' The file is restored before RefreshProperty so the singleton reloads the shipped values. The
    ''' shared sync table is cleared last, so the next test starts without one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile, FShippedDat)
        SmartClientEmbeddedDB.Instance.RefreshProperty()
        If FShippedConnections Is Nothing Then File.Delete(FConnectionsFile) Else File.WriteAllBytes(FConnectionsFile, FShippedConnections)
        SetSyncSettings(Nothing)
    End Sub

#Region "Helpers"
    ''' <summary>A designer control or private field of a screen.</summary>
    Private Shared Function Member(ByVal Target As Object, ByVal Name As String) As Object
        ' A property is tried first and then a field of the same name. If neither exists, GetField
        ' returns Nothing and the test stops with an exception, which exposes a renamed control.
        Dim vProperty As PropertyInfo = Target.GetType().GetProperty(Name, AnyMember)
        If vProperty IsNot Nothing Then Return vProperty.GetValue(Target)
        Return Target.GetType().GetField(Name, AnyMember).GetValue(Target)
    End Function

    Private Shared Sub Run(ByVal Target As Object, ByVal Name As String, ParamArray Args As Object())
        ' The lookup is by name only, so an overloaded method name throws AmbiguousMatchException.
        ' An exception raised inside the handler arrives wrapped in TargetInvocationException.
        Target.GetType().GetMethod(Name, AnyMember).Invoke(Target, Args)
    End Sub

    Private Shared Sub Click(ByVal Target As Object, ByVal Handler As String)
        ' Handlers get a Nothing sender and EventArgs.Empty, which fits the usual (sender, e)
        ' signature; a handler that reads sender would fail here.
        Run(Target, Handler, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Runs Action while a timer hands each modal window it opens to Answer; returns each window as
    ''' "caption: message" (the message of Mono's message box form, else the window's class).
    ''' </summary>
    Private Shared Function Answering(ByVal Answer As Action(Of Form), ByVal Action As Action) As List(Of String)
        ' A Windows Forms timer ticks through the message loop of the thread that created it. Its
        ' ticks therefore run while a ShowDialog inside Action is pumping messages, and they
        ' answer each box that blocks the test thread.
        Dim vSeen As New List(Of String)
        ' HashSet.Add returns False for a form already handled, so a box still open on a later
        ' tick is neither recorded nor answered twice.
        Dim vAnswered As New HashSet(Of Form)
        Using vTimer As New Timer With {.Interval = 50}
            AddHandler vTimer.Tick, Sub()
                                        ' OpenForms is copied first because Answer may close a
                                        ' form, which would change the collection during the loop.
                                        For Each vForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            If vForm.Modal AndAlso vAnswered.Add(vForm) Then
                                                ' Only message-box forms have a msgbox_text field.
                                                ' Any other modal window is recorded by class name;
                                                ' the password dialog, for example, becomes
                                                ' "Password: cli20042PasswordInput".
                                                Dim vText As FieldInfo = vForm.GetType().GetField("msgbox_text", AnyMember)
                                                vSeen.Add(vForm.Text & ": " & If(vText Is Nothing, vForm.GetType().Name, CStr(vText.GetValue(vForm))))
                                                ' Setting DialogResult on a modal form closes it and
                                                ' makes its ShowDialog return that value to the code
                                                ' under test.
                                                Answer(vForm)
                                            End If
                                        Next
                                    End Sub
            ' The timer starts before Action so the first dialog is caught. End Using disposes it,
            ' so no tick fires after Answering returns.
            vTimer.Start()
            Action()
        End Using
        Return vSeen
    End Function

    Private Shared Sub AnswerYes(ByVal Box As Form)
        Box.DialogResult = DialogResult.Yes
    End Sub

    ''' <summary>The support password dialog given Typed; OK pressed or the dialog just closed.</summary>
    Private Shared Function PasswordTyped(ByVal Typed As String, ByVal PressOK As Boolean) As Action(Of Form)
        ' One handler for the whole password flow: the dialog itself, then any box shown after it.
        Return Sub(vForm)
                   If TypeOf vForm Is cli20042PasswordInput Then
                       Member(vForm, "txtPassword").Text = Typed
                       ' PressOK runs the dialog's own OK handler. Otherwise Close ends ShowDialog
                       ' without that handler running, which the test treats as a refused
                       ' password.
                       If PressOK Then Click(vForm, "BtnPassword_Click") Else vForm.Close()
                   Else
                       ' Every other modal window, such as the "Incorrect password." box, is
                       ' acknowledged with OK.
                       vForm.DialogResult = DialogResult.OK
                   End If
               End Sub
    End Function

    ''' <summary>Step 1 and step 2 of the wizard as a user fills them.</summary>
    Private Function FilledWizard() As cli20040SetupWizard
        ' This is an instance function because step 1 needs this test's FHeadOfficePort; the step
        ' 1 login therefore targets a port with no server behind it.
        Dim vWizard As New cli20040SetupWizard()
        Member(vWizard, "txtAcServerProtocol").EditValue = "http"
        Member(vWizard, "txtAcServerIPHost").Text = "127.0.0.1"
        Member(vWizard, "txtAcServerPort").Text = FHeadOfficePort.ToString()
        Member(vWizard, "tbUserName").Text = "admin"
        Member(vWizard, "tbPassword").Text = "secret"
        Member(vWizard, "cbDatabase").Text = "HQDB"
        Member(vWizard, "txtEnableLogActivity").Checked = True
        Member(vWizard, "txtSyncManagerName").EditValue = "cli40060ProcessManager"
        ' The POS instance uses SQL Server's "host,port" form with a second free port, so the POS
        ' server cannot be reached either.
        Member(vWizard, "cboSQLServerInstanceName").EditValue = "127.0.0.1," & FreePort()
        Member(vWizard, "cboDatabaseName").EditValue = "POS"
        Member(vWizard, "txtUserName").EditValue = "sa"
        Member(vWizard, "txtPassword").EditValue = "pw"
        Return vWizard
    End Function

    ''' <summary>The shared settings table every sync panel reads, set the way InitSynchronize sets it.</summary>
    Private Shared Sub SetSyncSettings(ByVal Settings As DataTable)
        ' Each of the four base classes keeps its own shared dtSetting. All four get the same
        ' table so every kind of panel reads the same rows, and Nothing clears all of them.
        SmartSyncControlBase.dtSetting = Settings
        SmartSyncControlBaseMemberOnly.dtSetting = Settings
        SmartSyncControlBaseUploadOnly.dtSetting = Settings
        SmartSyncControlBasePOSUpdate.dtSetting = Settings
    End Sub

    ''' <summary>Rows of HQ AcClientSocketSyncAs: sync ID, auto-run Y/N, minutes.</summary>
    Private Shared Function SyncSettings(ParamArray Rows As Object()()) As DataTable
        ' The column names and types follow what the panels and the queue read: sync ID, Y/N
        ' auto-run flag, interval in minutes.
        Dim vTable As New DataTable()
        vTable.Columns.Add("AcClientSocketSyncID", GetType(String))
        vTable.Columns.Add("SyncAutoRunEnabled", GetType(String))
        vTable.Columns.Add("SyncAutoRunInMinute", GetType(Integer))
        For Each vRow As Object() In Rows
            vTable.Rows.Add(vRow)
        Next
        ' The key on the sync ID lets Rows.Find work on it. Setting the key also throws if two
        ' rows share an ID.
        vTable.PrimaryKey = New DataColumn() {vTable.Columns("AcClientSocketSyncID")}
        ' Building the table also installs it as the shared settings; callers rely on that side
        ' effect.
        SetSyncSettings(vTable)
        Return vTable
    End Function

    ''' <summary>Queue manager holding the settings rows as DoInitTask adds them, all due since two minutes ago.</summary>
    Private Shared Function QueuedManager(ByVal Settings As DataTable) As cli40060ProcessManager
        Dim vManager As New cli40060ProcessManager()
        ' A base time two minutes in the past makes every added task due on the first tick.
        Dim vBase As DateTime = Now.AddMinutes(-2)
        ' The empty filter keeps all rows, sorted by flag, then minutes, then ID. "N" rows come
        ' before "Y": for the first batch test the order is Member, CashSales, Stock, Voucher,
        ' POSUpdate.
        For Each vRow As DataRow In Settings.Select("", "SyncAutoRunEnabled, SyncAutoRunInMinute, AcClientSocketSyncID")
            Run(vManager, "DoAddTask", vRow, vBase)
        Next
        CType(Member(vManager, "FMySyncTask"), SmartSyncTask).TaskID = "Ready"
        Return vManager
    End Function

    ''' <summary>One tick of the queue's timer; the sync panel it started, if any.</summary>
    Private Shared Function Tick(ByVal Manager As cli40060ProcessManager) As SmartSyncControl
        ' Calls the timer's handler directly instead of waiting for the interval, so each call is
        ' exactly one scheduling step.
        Click(Manager, "tmrTaskExecutor_Tick")
        ' A started panel is placed in gcRunningTask; only its first child is looked at, and an
        ' empty collection means nothing was started.
        Dim vRunning As Control.ControlCollection = CType(Member(Manager, "gcRunningTask"), Control).Controls
        Return If(vRunning.Count = 0, Nothing, CType(vRunning(0), SmartSyncControl))
    End Function

    Private Shared Function TaskRow(ByVal Manager As cli40060ProcessManager, ByVal TaskID As String) As DataRow
        ' Rows.Find relies on a primary key on the TaskManager table keyed by sync ID. It returns
        ' Nothing for an ID that was never queued.
        Return CType(Member(Manager, "dsMaster"), DataSet).Tables("TaskManager").Rows.Find(TaskID)
    End Function
#End Region

#Region "Setup wizard"
    <Fact>
    Public Sub Step1Save_HeadOfficeSettingsReadBackAtStart()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' Yes answers the save confirmation, so the save goes ahead.
            Dim vBoxes As List(Of String) = Answering(AddressOf AnswerYes, Sub() Click(vWizard, "btnSaveStep01_Click"))
            ' Re-reading the file means the assertions check what was written to disk, not what
            ' the wizard holds in memory.
            SmartClientEmbeddedDB.Instance.RefreshProperty()

            Assert.Equal({"Save Settings: Are you sure you want to save the settings?"}, vBoxes)
            With SmartClientEmbeddedDB.Instance
                Assert.Equal({"i-Center", "http", "127.0.0.1", FHeadOfficePort.ToString()}, {.AcServerConnectionName, .AcServerProtocol, .AcServerIPHost, .AcServerPort})
                Assert.Equal({"HQDB", "admin", "secret", "Y", "cli40060ProcessManager"}, {.LastDatabaseName, .LastUserName, .LastPassword, .EnableLogFile, .SyncManagerName})
                Assert.True(.IsRememberLastLogin)
                ' A step 1 save leaves the POS database name empty.
                Assert.Equal("", .POSDatabaseName)
            End With
            ' The login attempt after the save fails because nothing answers on the head-office
            ' port, yet the settings asserted above were already written.
            Assert.Equal("Failed to login to DynaMod Database. Please make sure all information had been input in Step 1.", Member(vWizard, "lblConnectStatus").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Step1Save_AnsweredNo_NothingWritten()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' No on the confirmation must leave the file identical to the snapshot.
            Answering(Sub(vBox) vBox.DialogResult = DialogResult.No, Sub() Click(vWizard, "btnSaveStep01_Click"))

            Assert.Equal(FShippedDat, File.ReadAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile))
        End Using
    End Sub

    <Fact>
    Public Sub RetrieveLocation_SavesStep1And2ThenHeadOfficeUnreachable()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' The instance text holds a free port chosen in FilledWizard, so it is read back here
            ' to build the expected values.
            Dim vInstance As String = CStr(Member(vWizard, "cboSQLServerInstanceName").EditValue)

            Dim vBoxes As List(Of String) = Answering(AddressOf AnswerYes, Sub() Click(vWizard, "btnRetrieveLocationFromICenter_Click"))
            SmartClientEmbeddedDB.Instance.RefreshProperty()

            ' No confirmation box appears on this path; step 1 and step 2 are saved without
            ' asking.
            Assert.Empty(vBoxes)
            With SmartClientEmbeddedDB.Instance
                Assert.Equal({vInstance, "POS", "sa", "pw", "N"}, {.POSDatabaseInstance, .POSDatabaseName, .POSDatabaseUserName, .POSDatabasePassword, .POSDatabaseIsIntegratedSecurity})
                ' The saved string carries MultipleActiveResultSets, while the string shown in the
                ' wizard carries Asynchronous Processing (see the semicolon test below).
                Assert.Equal(String.Format("Data Source={0};Initial Catalog=POS;Persist Security Info=True;User ID=sa;Password=pw;MultipleActiveResultSets = True", vInstance), .POSDatabaseConnectionString)
                Assert.Equal({"HQDB", "cli40060ProcessManager"}, {.LastDatabaseName, .SyncManagerName})
            End With
            Assert.Equal("Failed to login. Please try again.", Member(vWizard, "lblConnectStatus").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Step2Save_POSNotAnswering_RefusedAndNothingWritten()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' The POS server does not answer, so the step 2 save is refused before anything is
            ' written.
            Answering(AddressOf AnswerYes, Sub() Click(vWizard, "btnSaveStep2Setting_Click"))

            Assert.Equal("Unable to save POS database connection. Failed to connect to POS database: POS", Member(vWizard, "lblConnectStatus").Text)
            Assert.Equal(FShippedDat, File.ReadAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile))
        End Using
    End Sub

    <Fact>
    Public Sub IntegratedSecurity_ConnectionStringShownWithoutLogin()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' Ticking the box alone rebuilds the connection string. The result has Integrated
            ' Security and no user ID or password, and no login is attempted.
            Member(vWizard, "chkIntegratedSecurity").Checked = True

            Assert.Equal(String.Format("Data Source={0};Initial Catalog=POS;Integrated Security=True;Asynchronous Processing = True", Member(vWizard, "cboSQLServerInstanceName").EditValue), Member(vWizard, "txtConnectionString").EditValue)
        End Using
    End Sub

    <Fact>
    Public Sub SqlAuthentication_PasswordWithSemicolon_KeptWholeInConnectionString()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' A semicolon in the password would otherwise split the connection string into
            ' separate parts.
            Member(vWizard, "txtPassword").EditValue = "pw;2024"

            ' The password is wrapped in double quotes, so the semicolon stays part of the value.
            Assert.Equal(String.Format("Data Source={0};Initial Catalog=POS;Persist Security Info=True;User ID=sa;Password=""pw;2024"";Asynchronous Processing = True", Member(vWizard, "cboSQLServerInstanceName").EditValue), Member(vWizard, "txtConnectionString").EditValue)
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseList_POSServerNotAnswering_ReportedAndBoxReset()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' The button handler gets Nothing for both arguments; the only box expected is the
            ' retrieval error, answered with OK.
            Dim vBoxes As List(Of String) = Answering(Sub(vBox) vBox.DialogResult = DialogResult.OK, Sub() Run(vWizard, "cboDatabaseName_ButtonClick", Nothing, Nothing))

            Assert.Equal(1, vBoxes.Count)
            Assert.StartsWith("Retrieve Database: ", vBoxes(0))
            ' After the failure, the database box falls back to the POS name held in the settings.
            Assert.Equal(SmartClientEmbeddedDB.Instance.POSDatabaseName, Member(vWizard, "cboDatabaseName").EditValue)
        End Using
    End Sub

    <Fact>
    Public Sub Step4Save_HeadOfficeDown_ConnectionsFileAndPortUntouched()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            Dim vConnections As Byte() = File.ReadAllBytes(FConnectionsFile)
            ' A new client socket port is typed. The assertions below prove it was neither written
            ' to the connections file nor saved.
            Member(vWizard, "txtClientSocketPort").Text = "18100"

            Dim vBoxes As List(Of String) = Answering(AddressOf AnswerYes, Sub() Click(vWizard, "btnSaveSettingClientAsServer_Click"))

            ' Two boxes are expected: the confirmation, answered Yes, then the error from the
            ' head-office lookup.
            Assert.Equal(2, vBoxes.Count)
            Assert.StartsWith("Error: Client Socket ID not found in server", vBoxes(1))
            Assert.Equal(vConnections, File.ReadAllBytes(FConnectionsFile))
            Assert.Equal(FShippedDat, File.ReadAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile))
        End Using
    End Sub
#End Region

#Region "Support password"
    <Fact>
    Public Sub RetrieveRegisteredSocket_WrongPassword_RefusedBeforeAnythingSaved()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' The wrong password is entered and OK pressed. The second window is the refusal box,
            ' and the file comparison shows the refusal came before any save.
            Dim vWindows As List(Of String) = Answering(PasswordTyped("not-the-password", True), Sub() Click(vWizard, "btnSaveStep3Retrieve_Click"))

            Assert.Equal({"Password: cli20042PasswordInput", "Password: Incorrect password."}, vWindows)
            Assert.Equal(FShippedDat, File.ReadAllBytes(SmartClientEmbeddedDB.Instance.DatasetFile))
        End Using
    End Sub

    <Fact>
    Public Sub RestorePOSData_PasswordDialogClosedWithoutOK_Refused()
        Using vWizard As cli20040SetupWizard = FilledWizard()
            ' The text is typed but OK is never pressed. The same refusal follows, so a closed
            ' dialog counts as a wrong password.
            Dim vWindows As List(Of String) = Answering(PasswordTyped("typed-but-not-confirmed", False), Sub() Click(vWizard, "btnRestorePOSData_Click"))

            Assert.Equal({"Password: cli20042PasswordInput", "Password: Incorrect password."}, vWindows)
        End Using
    End Sub
#End Region

#Region "Batch screens"
    <Fact>
    Public Sub ProcessManager_RunsEnabledSyncsInTheirFixedOrder()
        ' Member is disabled, so it never runs. The other four are added in minute order, yet the
        ' expected run order differs from it.
        Using vManager As cli40060ProcessManager = QueuedManager(SyncSettings({"Stock", "Y", 15}, {"Voucher", "Y", 30}, {"Member", "N", 5}, {"CashSales", "Y", 10}, {"POSUpdate", "Y", 60}))
            Dim vRun As New List(Of String)

            ' Four turns, one per enabled sync. A turn that starts nothing ends the loop early,
            ' and the comparison below then fails.
            For vTurn As Integer = 1 To 4
                Dim vPanel As SmartSyncControl = Tick(vManager)
                vRun.Add(If(vPanel Is Nothing, "(none)", vPanel.AcClientSocketSyncID))
                If vPanel Is Nothing Then Exit For
                Assert.Equal(SmartSyncControl.ProcessTriggerMethodEnum.Auto, vPanel.ProcessTriggerMethod)
                ' While its panel runs, the task's queue row is marked as running.
                Assert.Equal("Y", TaskRow(vManager, vPanel.AcClientSocketSyncID)("TaskIsRunning"))
                ' A fresh log is set before DoProcessFinalized, so the panel can finish and free
                ' the queue for the next tick.
                vPanel.ProcessLog = New SmartAccErrMsgList
                vPanel.DoProcessFinalized()
            Next

            ' POSUpdate runs first even though its interval of 60 is the longest, so the order is
            ' neither by interval nor by the order rows were added.
            Assert.Equal({"POSUpdate", "CashSales", "Stock", "Voucher"}, vRun)
        End Using
    End Sub

    <Fact>
    Public Sub ProcessManager_StartedPanelTakesScheduleFromSettingsAndRunsAlone()
        Using vManager As cli40060ProcessManager = QueuedManager(SyncSettings({"Member", "N", 5}, {"Stock", "Y", 15}, {"Voucher", "Y", 30}))
            ' Member is disabled, so the first tick starts Stock, the first enabled row.
            Dim vPanel As SmartSyncControl = Tick(vManager)

            Assert.IsType(Of cli90070SyncStock)(vPanel)
            Assert.True(vPanel.ProcessAutoRunEnabled)
            ' The panel takes its flag and its interval of 15 from the settings row, not from its
            ' own defaults.
            Assert.Equal(15, vPanel.ProcessAutoRunInMinute)
            Assert.Equal("Current Task: Stock", Member(vManager, "lblCurrentTask").Text)
            ' A second tick returns the same panel: no other sync starts while one is running.
            Assert.Same(vPanel, Tick(vManager))
        End Using
    End Sub

    <Fact>
    Public Sub ProcessManager_SyncIDWithoutPanel_StartsNothingAndQueueGoesOn()
        ' A sync ID that has no panel class.
        Using vManager As cli40060ProcessManager = QueuedManager(SyncSettings({"XilnexSalesSubmit", "Y", 30}))
            Assert.Null(Tick(vManager))

            ' The queue row keeps an empty class name and is not marked running.
            Assert.Equal({"", "N"}, {TaskRow(vManager, "XilnexSalesSubmit")("TaskClassName"), TaskRow(vManager, "XilnexSalesSubmit")("TaskIsRunning")})
            Assert.False(CType(Member(vManager, "FMySyncTask"), SmartSyncTask).TaskIsRunning)
            ' The executor timer stays enabled, so later tasks still get their turn.
            Assert.True(CType(Member(vManager, "tmrTaskExecutor"), Timer).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ProcessManager_SyncIDWithoutPanel_WaitsItsIntervalWhileOthersRun()
        Using vManager As cli40060ProcessManager = QueuedManager(SyncSettings({"EInvoiceSetting", "Y", 30}, {"Voucher", "Y", 30}))
            Assert.Null(Tick(vManager))

            ' After the empty turn, that task's next run is pushed past 29 minutes from now, which
            ' fits its 30-minute interval.
            Assert.True(CDate(TaskRow(vManager, "EInvoiceSetting")("TaskNextRunDateTime")) > Now.AddMinutes(29))
            ' The very next tick starts Voucher instead of waiting.
            Assert.IsType(Of cli90200SyncVoucher)(Tick(vManager))
        End Using
    End Sub

    <Fact>
    Public Sub UploadOnly_UploadNowMakesItsPanelsDueWithAutoRunFromSettings()
        ' The settings must be in place before the screen is built, because its panels read the
        ' shared table.
        SyncSettings({"CashSales", "Y", 10}, {"Member", "N", 5}, {"Voucher", "Y", 30}, {"Stock", "Y", 15})
        Using vScreen As New cli40050UploadOnly()
            ' Panels are collected from the screen's direct children and from one level below; any
            ' panel nested deeper is not counted.
            Dim vPanels As List(Of SmartSyncControl) = vScreen.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is SmartSyncControl, {c}, c.Controls.Cast(Of Control)())).OfType(Of SmartSyncControl)().ToList()
            ' The loop variable is Object, so the LoadSetting call below is late-bound.
            For Each vPanel As Object In vPanels
                vPanel.LoadSetting()
            Next

            Run(vScreen, "ProcessAllUploadsNow")

            ' Eleven panels exist, yet the settings have only four rows. Every panel becomes due
            ' after ProcessAllUploadsNow, whether it has a row or not.
            Assert.Equal(11, vPanels.Count)
            Assert.All(vPanels, Sub(p) Assert.True(p.ProcessNextRunTime <= Now))
            ' Only CashSales and Voucher end up with auto-run on; Member's row says N and stays
            ' off.
            Assert.Equal({"CashSales", "Voucher"}, vPanels.Where(Function(p) p.ProcessAutoRunEnabled).Select(Function(p) p.AcClientSocketSyncID).OrderBy(Function(s) s))
        End Using
    End Sub

    <Fact>
    Public Sub SyncPanel_LoadedWithoutSettingsTable_WritesNoSettingsToHeadOffice()
        ' With no table, LoadSetting has no row to read.
        SetSyncSettings(Nothing)
        Using vPanel As New cli90070SyncStock()
            vPanel.LoadSetting()

            ' The interval falls back to 5 minutes, and the log stays Nothing, so no settings call
            ' reached the head office.
            Assert.Equal(5, CInt(Member(vPanel, "txtSyncAutoRunInMinute").EditValue))
            Assert.Null(vPanel.ProcessLog)
        End Using
    End Sub
#End Region

#Region "Connections file"
    <Fact>
    Public Sub ConnectionsFile_WrittenBySetupReadBackByWizardAndService()
        Dim vRead As New SmartDaConnection(FConnectionsFile)
        Dim vSetup As New DataSet()
        ' CreateXML takes one DataSet holding both tables, so the tables read from the file are
        ' placed into one.
        vSetup.Tables.Add(vRead.DtMaster)
        vSetup.Tables.Add(vRead.DtConnection)
        vRead.DtMaster.Rows(0)("MaxPoolSize") = 25
        vRead.DtConnection.Rows(0)("Default") = "False"
        ' The added row's values follow the column order of the connection table: name, connection
        ' string, default flag, description, driver type.
        vRead.DtConnection.Rows.Add("POS2", "MSSQL.NET?Server=127.0.0.1,1433;Database=POS2;UserID=sa;Password=pw;", "True", "Second", "MSSQL")

        ' Writes to the file read at the top of this test; the reader that follows proves that
        ' path.
        SmartDaConnection.CreateXML(vSetup)

        Dim vBack As New SmartDaConnection(FConnectionsFile)
        ' Master row values in column order; only the pool size changes from what the default file
        ' provides.
        Assert.Equal({"True", "Wait", "25", "1", "60"}, vBack.DtMaster.Rows(0).ItemArray.Select(Function(v) v.ToString()))
        Assert.Equal({"TouchPOS", "POS2"}, vBack.DtConnection.Rows.Cast(Of DataRow)().Select(Function(r) r("Name").ToString()))
        ' A second copy of the file under the test assembly's name, for the server-side
        ' ConnectionManager to load.
        Dim vServiceFile As String = Path.Combine(FAppDir, GetType(ScreenTests).Assembly.GetName().Name & ".daConnections")
        File.Copy(FConnectionsFile, vServiceFile, True)
        Try
            Dim vManager As New ConnectionManager()
            vManager.Load()
            ' POS2 is the default because its flag is "True" and the first connection's flag was
            ' set to "False".
            Assert.Equal("POS2", vManager.ConnectionDefinitions.DefaultItem.Name)
            Assert.Equal("MSSQL.NET?Server=127.0.0.1,1433;Database=POS2;UserID=sa;Password=pw;", vManager.ConnectionDefinitions.DefaultItem.ConnectionString)
        Finally
            ' The copy is deleted even when an assertion above fails.
            File.Delete(vServiceFile)
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionDialog_EditsKnownPartsKeepsDriverAndOthers()
        ' A connection string with integrated security and an extra Connect Timeout part.
        Using vDialog As New SmartServerSocketROConnectionDialog("MSSQL.NET?Server=localhost;Database=TouchPOS;Integrated Security=SSPI;Connect Timeout=2;")
            Assert.Equal({"MSSQL.NET", "localhost", "TouchPOS", ""}, {Member(vDialog, "txtDriverName").Text, Member(vDialog, "txtServer").Text, Member(vDialog, "txtDatabase").Text, Member(vDialog, "txtUserID").Text})
            Assert.True(Member(vDialog, "chkIntegratedSecurity").Checked)

            Member(vDialog, "txtServer").Text = "127.0.0.1,1433"
            Member(vDialog, "txtUserID").Text = "sa"
            Member(vDialog, "chkIntegratedSecurity").Checked = False

            ' Server, Database and Integrated Security are rewritten in place and Connect Timeout
            ' keeps its position. UserID and an empty Password are added at the end, and the
            ' driver prefix stays in front.
            Assert.Equal("MSSQL.NET?Server=127.0.0.1,1433;Database=TouchPOS;Integrated Security=False;Connect Timeout=2;UserID=sa;Password=;", vDialog.buildConnectionString())
        End Using
    End Sub
#End Region

End Class
