' When the form is shown, this copies an update from the folder given as the first command-line
' argument into the parent of the folder this program runs from, then starts the executable named
' by the second argument. Before copying, destination files that share a name with top-level
' source files are zipped into a timestamped backup beside the source folder. The two helper
' functions split a path into its folder and that folder's own name; they are used to create
' destination folders and to skip one folder by name. Any exception shows a message box and exits.
Imports System.IO
Imports ComponentSoft.Compression

Public Class SmartUpdateTransfer

    Public Function FolderFromFileName(ByVal FileFullPath As String) As String
        ' With no separator, LastIndexOfAny gives -1, so the result is empty; for "C:\a\b.txt" the
        ' index 4 becomes 5, giving "C:\a\" with its trailing separator.
        Dim tmp As Integer = FileFullPath.LastIndexOfAny(Path.DirectorySeparatorChar.ToString().ToCharArray())
        tmp += 1
        Return FileFullPath.Substring(0, tmp)
    End Function

    Public Function LastFolderNameFromFileName(ByVal FileFullPath As String) As String
        ' For "C:\app\SmartUpdateTransfer\x.dll" the parent is "C:\app\SmartUpdateTransfer", so
        ' "SmartUpdateTransfer" is returned.
        FileFullPath = Directory.GetParent(FileFullPath).ToString()
        Dim tmp As Integer = FileFullPath.LastIndexOfAny(Path.DirectorySeparatorChar.ToString().ToCharArray())
        tmp += 1
        Return FileFullPath.Substring(tmp, FileFullPath.Length - tmp)
    End Function

    Private Sub SmartUpdateTransfer_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Try
            lblStatus.Text = "Starting Smart Update Transfer..."
            Application.DoEvents()
            Dim _SourceDirectory As String = My.Application.CommandLineArgs.Item(0)
            Dim _Executable As String = My.Application.CommandLineArgs.Item(1)
            ' The target install is the parent of this program's own folder.
            Dim _DestinationDirectory As String = Directory.GetParent(Application.StartupPath).ToString()
            Me.Text = _Executable
            If _Executable.ToLower() = "smartimsclientsocket.exe" Then
                Me.TopMost = False
                Me.WindowState = FormWindowState.Minimized
            End If
            ' The trailing separator makes Path.GetDirectoryName return the source folder itself,
            ' and keeps the prefix replaced later in the loop that applies updates aligned with
            ' full file paths.
            If _SourceDirectory.Chars(_SourceDirectory.Length - 1).ToString() <> Path.DirectorySeparatorChar.ToString() Then
                _SourceDirectory += Path.DirectorySeparatorChar.ToString()
            End If
            Dim di As New DirectoryInfo(Path.GetDirectoryName(_SourceDirectory))
            ' Only top-level files are listed here, so the backup covers only those names, while
            ' the copy below recurses into subfolders.
            Dim sourceFiles As FileInfo() = di.GetFiles()
            If _SourceDirectory = String.Empty Then
                MessageBox.Show("Error updating program, please try again.", "Smart Update Transfer - " + _Executable, MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Application.Exit()
            Else
                If _Executable.ToLower() = "touchfnb.exe" Or _Executable.ToLower() = "touchpos.exe" Or _Executable.ToLower() = "touchnpos.exe" Then
                    ' Pauses before touching files, six seconds for three named executables and
                    ' three seconds for all others.
                    System.Threading.Thread.Sleep(6000)
                Else
                    System.Threading.Thread.Sleep(3000)
                End If
                Try
                    lblStatus.Text = "Backup target update files..."
                    Application.DoEvents()
                    Dim BackupFileName As String = "Backup before upgrade to " + di.Name + "_" + Now.ToString("yyyyMMdd_HHmmss") + ".zip"
                    Dim BackupFullPath As String = Directory.GetParent(Directory.GetParent(_SourceDirectory).ToString()).ToString() + Path.DirectorySeparatorChar.ToString() + BackupFileName
                    Using x As New Zip
                        x.Create(BackupFullPath)
                        For Each finfo As FileInfo In sourceFiles
                            If File.Exists(_DestinationDirectory + Path.DirectorySeparatorChar.ToString() + finfo.Name) Then
                                x.AddFile(_DestinationDirectory + Path.DirectorySeparatorChar.ToString() + finfo.Name)
                            End If
                        Next
                        x.Close()
                    End Using
                Catch err As Exception
                    MessageBox.Show("Error backup file, please try again." + Chr(13) + Chr(10) + err.ToString(), "Smart Update Transfer - " + _Executable, MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Application.Exit()
                    Exit Sub
                End Try
                lblStatus.Text = "Applying updates..."
                Application.DoEvents()
                For Each newPath As String In Directory.GetFiles(_SourceDirectory, "*.*", System.IO.SearchOption.AllDirectories)
                    Dim _ActualDestination As String = newPath.Replace(_SourceDirectory, _DestinationDirectory + Path.DirectorySeparatorChar.ToString())
                    If Not Directory.Exists(FolderFromFileName(_ActualDestination)) Then
                        Directory.CreateDirectory(FolderFromFileName(_ActualDestination))
                    End If
                    ' The folder is created before this check, but files whose immediate folder is
                    ' named smartupdatetransfer, in any case, are not copied.
                    If LastFolderNameFromFileName(_ActualDestination).ToLower() = "smartupdatetransfer" Then
                        Continue For
                    End If
                    File.Copy(newPath, _ActualDestination, True)
                Next
                ' For the same three executables, files under "New Reports" are flattened into the
                ' destination's Report folder, and only names not already there are copied, so
                ' existing reports stay untouched.
                If _Executable.ToLower() = "touchfnb.exe" Or _Executable.ToLower() = "touchpos.exe" Or _Executable.ToLower() = "touchnpos.exe" Then
                    If Directory.Exists(_SourceDirectory + "New Reports") Then
                        For Each newPath As String In Directory.GetFiles(_SourceDirectory + "New Reports", "*.*", System.IO.SearchOption.AllDirectories)
                            If Not File.Exists(_DestinationDirectory + Path.DirectorySeparatorChar.ToString() + "Report" + Path.DirectorySeparatorChar.ToString() + Path.GetFileName(newPath)) Then
                                File.Copy(newPath, _DestinationDirectory + Path.DirectorySeparatorChar.ToString() + "Report" + Path.DirectorySeparatorChar.ToString() + Path.GetFileName(newPath), True)
                            End If
                        Next
                    End If
                End If
                lblStatus.Text = "Restarting program..."
                Application.DoEvents()
                ' The executable is started from the destination folder before this program exits.
                Process.Start(_DestinationDirectory + Path.DirectorySeparatorChar.ToString() + _Executable)
                Application.Exit()
            End If
        Catch ex As Exception
            ' This also catches a missing command-line argument, since Item throws when fewer than
            ' two are given.
            MessageBox.Show("Error updating program, please try again." + Chr(13) + Chr(10) + ex.ToString(), "Smart Update Transfer", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub

End Class
