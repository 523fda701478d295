Public Class ProbeTstart
    <Fact>
    Public Sub Probe()
        Dim e = Reflection.Assembly.GetEntryAssembly()
        File.WriteAllText("/tmp/tstart/probe.txt", String.Join(vbLf, {
            "entry=" & If(e Is Nothing, "null", e.Location),
            "dat=" & SmartClientEmbeddedDB.Instance.DatasetFile,
            "base=" & AppDomain.CurrentDomain.BaseDirectory,
            "startup=" & System.Windows.Forms.Application.StartupPath,
            "cwd=" & Environment.CurrentDirectory}))
    End Sub
End Class
