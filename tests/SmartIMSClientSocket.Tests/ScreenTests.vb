Imports System.Reflection
Imports System.Windows.Forms

<Collection("SmartIMSClientSocket settings")>
Public Class ScreenTests

    <Fact>
    Public Sub ProbeMessageBox()
        Dim vSeen As New List(Of String)
        Dim vTimer As New Timer With {.Interval = 200}
        AddHandler vTimer.Tick, Sub()
                                    For Each vForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        vSeen.Add(vForm.GetType().FullName & ":" & vForm.Text & ":" & vForm.Modal)
                                        vForm.DialogResult = DialogResult.Yes
                                    Next
                                End Sub
        vTimer.Start()
        Dim vResult = MessageBox.Show("Are you sure?", "Save Settings", MessageBoxButtons.YesNo)
        vTimer.Stop()
        File.WriteAllText("/tmp/tscr-probe.txt", vResult.ToString() & vbLf & String.Join(vbLf, vSeen))
    End Sub

    <Fact>
    Public Sub ProbeOthers()
        Dim vOut As New List(Of String)
        For Each vMake As Func(Of Object) In New Func(Of Object)() {Function() New cli40060ProcessManager(), Function() New cli40050UploadOnly(), Function() New cli20042PasswordInput(), Function() New SmartServerSocketROConnectionDialog("MSSQL.NET?Server=a;Database=b;")}
            Try
                Dim o = vMake()
                vOut.Add("ok " & o.GetType().Name)
            Catch ex As Exception
                vOut.Add(ex.ToString())
            End Try
        Next
        Dim vDc As New SmartDaConnection(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartIMSClientSocket.daConnections.default"))
        Dim vDs As New System.Data.DataSet()
        vDs.Tables.Add(vDc.DtMaster)
        vDs.Tables.Add(vDc.DtConnection)
        Dim vBefore = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
        SmartDaConnection.CreateXML(vDs)
        vOut.Add("new files: " & String.Join(",", Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Except(vBefore)))
        File.WriteAllText("/tmp/tscr-probe3.txt", String.Join(vbLf, vOut))
    End Sub

    <Fact>
    Public Sub ProbeWizard()
        Dim vText As String
        Try
            Dim vForm As New cli20040SetupWizard()
            vText = "created"
        Catch ex As Exception
            vText = ex.ToString()
        End Try
        File.WriteAllText("/tmp/tscr-probe2.txt", vText)
    End Sub

End Class
