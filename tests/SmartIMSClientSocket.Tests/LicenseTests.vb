Imports System.Xml.Serialization
Imports SmartIMSClientSocket

Public Class LicenseTests

    ' SmartLicenseData.FindLicenseInfo starts the reader from Application.StartupPath, which under the test host
    ' is the host's folder; the same run is made here from the SmartSLRArg folder that 002's build places.
    <Fact>
    Public Sub LicenceReader_RunAs002RunsIt_WritesXmlThat002ReadsAsNotActivated()
        Dim vReaderDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartSLRArg")
        Dim vLicenseXml As String = Path.Combine(vReaderDir, "License.xml")
        File.Delete(vLicenseXml)

        Dim vStart As New ProcessStartInfo("mono", """" & Path.Combine(vReaderDir, "SmartLicenseReaderProgramArg.exe") & """ "" ProgramName = TouchPOS; LicenseFileName = License""") With {.UseShellExecute = False}
        Using vProcess As Process = Process.Start(vStart)
            Assert.True(vProcess.WaitForExit(60000))
        End Using

        Using vReader As New StreamReader(vLicenseXml)
            Dim vLicense As SmartLicenseData = CType(New XmlSerializer(GetType(SmartLicenseData)).Deserialize(vReader), SmartLicenseData)
            Assert.False(vLicense.ProductIsActivate)
            Assert.Equal(New Date(1, 1, 1), vLicense.ProductActivationDate)
        End Using
    End Sub

End Class
