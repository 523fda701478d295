Imports System.Diagnostics
Imports System.IO.Compression

''' <summary>
''' Each test gets its own temp root, which Dispose deletes; xUnit builds a new instance for every
''' test. The tests run the built SmartUpdateTransfer.exe under mono, and the failure test closes
''' its window through X11.
''' </summary>
Public Class SmartUpdateTransferTests
    Implements IDisposable

    ''' <summary>
    ''' These libX11 imports are used only by CloseWindow to send a close request to a window.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal Name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Name As String, ByVal OnlyIfExists As Integer) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Window As IntPtr, ByVal Propagate As Integer, ByVal Mask As IntPtr, ByVal XEvent As Long()) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal Display As IntPtr) As Integer

    Private ReadOnly FRoot As String = Path.Combine(Path.GetTempPath(), "SmartUpdateTransferTests_" & Guid.NewGuid().ToString("N"))

    Private ReadOnly Property Installation As String
        Get
            Return Path.Combine(FRoot, "install")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, removing the installation, the package folders and the backup
        ' zips together.
        If Directory.Exists(FRoot) Then Directory.Delete(FRoot, True)
    End Sub

    ' The installation gets the built updater in its SmartUpdateTransfer folder and a program that marks its start.
    Private Sub MakeInstallation(ByVal Executable As String)
        ' The updater and ComponentSoft.dll are copied from the test output folder into the
        ' installation's SmartUpdateTransfer folder.
        Directory.CreateDirectory(Path.Combine(Installation, "SmartUpdateTransfer"))
        For Each f As String In {"SmartUpdateTransfer.exe", "ComponentSoft.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(Installation, "SmartUpdateTransfer", f))
        Next
        ' The "program" is a shell script that creates a file named started next to itself, so
        ' tests can tell whether the updater launched it.
        File.WriteAllText(Path.Combine(Installation, Executable), "#!/bin/sh" & vbLf & "touch ""$(dirname ""$0"")/started""" & vbLf)
        ' Without the execute bit the script could not be started.
        Process.Start("chmod", "+x """ & Path.Combine(Installation, Executable) & """").WaitForExit()
    End Sub

    Private Function MakeSource(ByVal Name As String, ByVal ParamArray Files As String()) As String
        ' Sources live under FRoot/pkg, which is where the updater's backup zip is looked for
        ' later.
        Dim source As String = Path.Combine(FRoot, "pkg", Name)
        For Each f As String In Files
            ' The folders are created for each file, so nested paths such as sub/c.txt work.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(source, f)))
            ' Every source file holds "new", while installed files hold "old", so each assertion
            ' shows which copy survived.
            File.WriteAllText(Path.Combine(source, f), "new")
        Next
        Return source
    End Function

    Private Function StartUpdater(ByVal Source As String, ByVal Executable As String) As Process
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(Installation, "SmartUpdateTransfer", "SmartUpdateTransfer.exe"), Source, Executable))
        psi.UseShellExecute = False
        ' MONO_IOMAP=all has mono ignore case and backslash differences in file paths.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Private Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        ' The condition is polled up to 150 times with 200 ms pauses, about 30 seconds in all.
        For i As Integer = 1 To 150
            If Condition() Then Return True
            Threading.Thread.Sleep(200)
        Next
        Return False
    End Function

    Private Function InstalledText(ByVal RelativePath As String) As String
        Return File.ReadAllText(Path.Combine(Installation, RelativePath))
    End Function

    <Fact>
    Public Sub UpdateBacksUpTopLevelFilesCopiesTheTreeAndStartsTheProgram()
        MakeInstallation("app.exe")
        File.WriteAllText(Path.Combine(Installation, "a.dll"), "old")
        File.WriteAllText(Path.Combine(Installation, "keep.txt"), "old")
        Directory.CreateDirectory(Path.Combine(Installation, "sub"))
        File.WriteAllText(Path.Combine(Installation, "sub", "c.txt"), "old")
        Dim updaterBefore As Byte() = File.ReadAllBytes(Path.Combine(Installation, "SmartUpdateTransfer", "SmartUpdateTransfer.exe"))
        ' The source also contains a SmartUpdateTransfer.exe, which must not replace the running
        ' updater.
        Dim source As String = MakeSource("Update1", "a.dll", "b.txt", Path.Combine("sub", "c.txt"), Path.Combine("SmartUpdateTransfer", "SmartUpdateTransfer.exe"))

        Using p As Process = StartUpdater(source, "app.exe")
            Assert.True(p.WaitForExit(60000))
        End Using

        Assert.Equal("new", InstalledText("a.dll"))
        Assert.Equal("new", InstalledText("b.txt"))
        Assert.Equal("new", InstalledText(Path.Combine("sub", "c.txt")))
        Assert.Equal("old", InstalledText("keep.txt"))
        ' The updater's own file keeps its original bytes, and its folder still holds only the two
        ' copied files.
        Assert.Equal(updaterBefore, File.ReadAllBytes(Path.Combine(Installation, "SmartUpdateTransfer", "SmartUpdateTransfer.exe")))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(Installation, "SmartUpdateTransfer")).Length)
        Dim backup As String = Assert.Single(Directory.GetFiles(Path.Combine(FRoot, "pkg"), "Backup before upgrade to Update1_*.zip"))
        Using zip As ZipArchive = ZipFile.OpenRead(backup)
            ' Only a.dll is both top-level in the installation and present in the source. b.txt is
            ' new, keep.txt is not in the source and sub/c.txt is not top-level, so the zip holds
            ' a.dll alone, with its old content.
            Assert.Equal("a.dll", Assert.Single(zip.Entries).FullName)
            Using reader As New StreamReader(zip.Entries(0).Open())
                Assert.Equal("old", reader.ReadToEnd())
            End Using
        End Using
        ' The program is launched after the copy, so its marker file is polled rather than checked
        ' once.
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(Installation, "started"))))
    End Sub

    <Fact>
    Public Sub FolderFromFileNameKeepsThePathUpToTheLastSeparator()
        Using form As New Global.SmartUpdateTransfer.SmartUpdateTransfer
            ' The folder is kept up to and including the last separator.
            Assert.Equal(Path.Combine("app", "Report") & Path.DirectorySeparatorChar, form.FolderFromFileName(Path.Combine("app", "Report", "a.rpt")))
            ' A bare file name has no folder, so the result is empty.
            Assert.Equal(String.Empty, form.FolderFromFileName("a.rpt"))
        End Using
    End Sub

    <Fact>
    Public Sub LastFolderNameFromFileNameGivesTheNameOfTheFilesFolder()
        Using form As New Global.SmartUpdateTransfer.SmartUpdateTransfer
            ' This gives the name of the folder that directly holds the file, not the full path.
            Assert.Equal("SmartUpdateTransfer", form.LastFolderNameFromFileName(Path.Combine(FRoot, "install", "SmartUpdateTransfer", "x.dll")))
        End Using
    End Sub

    <Fact>
    Public Sub NewReportsAreOnlyAddedToReportForThePosPrograms()
        MakeInstallation("touchpos.exe")
        Directory.CreateDirectory(Path.Combine(Installation, "Report"))
        File.WriteAllText(Path.Combine(Installation, "Report", "r1.rpt"), "old")
        Dim source As String = MakeSource("Update2", Path.Combine("New Reports", "r1.rpt"), Path.Combine("New Reports", "r2.rpt"))

        Using p As Process = StartUpdater(source, "touchpos.exe")
            Assert.True(p.WaitForExit(60000))
        End Using

        ' r1.rpt already exists in Report, so the "New Reports" copy does not replace it; only
        ' r2.rpt is added.
        Assert.Equal("old", InstalledText(Path.Combine("Report", "r1.rpt")))
        Assert.Equal("new", InstalledText(Path.Combine("Report", "r2.rpt")))
    End Sub

    <Fact>
    Public Sub FailedBackupShowsAnErrorAndCopiesNothing()
        MakeInstallation("app.exe")
        File.WriteAllText(Path.Combine(Installation, "a.dll"), "old")
        ' The backup zip is named after the source folder; this name makes it longer than a file name may be.
        Dim source As String = MakeSource(New String("u"c, 230), "a.dll", "b.txt")

        Using p As Process = StartUpdater(source, "app.exe")
            Dim box As String = Nothing
            Try
                ' The error box is found by its title; polling covers the time the updater takes
                ' to fail and show it.
                Assert.True(WaitFor(Function()
                                        box = FindWindow("Smart Update Transfer - app.exe")
                                        Return box IsNot Nothing
                                    End Function))
                ' Closing the box lets the updater go on to exit, which the next line waits for.
                CloseWindow(box)
                Assert.True(p.WaitForExit(30000))
            Finally
                ' If an assertion fails before the updater exits, it is killed so no stray mono
                ' process stays behind.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using

        ' The failed backup must stop the whole update: a.dll is unchanged, b.txt is not copied
        ' and the program is never started.
        Assert.Equal("old", InstalledText("a.dll"))
        Assert.False(File.Exists(Path.Combine(Installation, "b.txt")))
        Assert.False(File.Exists(Path.Combine(Installation, "started")))
    End Sub

    Private Function FindWindow(ByVal Title As String) As String
        Dim psi As New ProcessStartInfo("xwininfo", "-root -tree")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            ' xwininfo -root -tree prints one window per line as its hex id followed by the quoted
            ' title, so the line is matched on the title in quotes.
            Dim line As String = p.StandardOutput.ReadToEnd().Split(ChrW(10)).FirstOrDefault(Function(l) l.Contains("""" & Title & """"))
            p.WaitForExit()
            ' After trimming the indentation, the first space-separated field is the window id,
            ' for example "0x1a00003".
            Return If(line Is Nothing, Nothing, line.Trim().Split(" "c)(0))
        End Using
    End Function

    ' Asks the window to close as a window manager's close button does (WM_DELETE_WINDOW).
    Private Sub CloseWindow(ByVal WindowId As String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' Convert.ToInt64 with base 16 accepts the "0x" prefix that xwininfo prints.
        Dim window As New IntPtr(Convert.ToInt64(WindowId, 16))
        ' 24 longs make up the 64-bit XEvent. Each XClientMessageEvent field takes one 8-byte
        ' slot: 0 type, 4 window, 5 message_type, 6 format and 7 the first data long.
        Dim clientMessage(23) As Long
        ' 33 is the X11 ClientMessage event type.
        clientMessage(0) = 33
        clientMessage(4) = window.ToInt64()
        clientMessage(5) = XInternAtom(display, "WM_PROTOCOLS", 0).ToInt64()
        ' Format 32 means the data is read as longs, which holds the WM_DELETE_WINDOW atom in slot
        ' 7.
        clientMessage(6) = 32
        clientMessage(7) = XInternAtom(display, "WM_DELETE_WINDOW", 0).ToInt64()
        ' With no propagation and an empty event mask, the event goes to the client that owns the
        ' window.
        XSendEvent(display, window, 0, IntPtr.Zero, clientMessage)
        XCloseDisplay(display)
    End Sub

End Class
