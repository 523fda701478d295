/*
 * Runs the built program under mono with different command-line arguments and checks the XML file
 * it writes. One test deserializes that file into SmartLicenseData and matches it against the VB
 * declarations in 002. The other test checks which file name each argument form produces. Each run
 * gets its own GUID-named folder, so one run never sees another run's output.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.Serialization;
using SmartLicenseReaderProgramArg.lib;
using Xunit;

namespace SmartLicenseReaderProgramArg.Tests
{
    public class ProgramTests
    {
        // Starts the built program from <app folder>\SmartSLRArg\, as 002 does, and returns that folder.
        static string Run(string arguments)
        {
            // Callers look for the XML in the returned folder. arguments is appended directly
            // after the quoted exe path, so it must begin with a space.
            string dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "runs", Guid.NewGuid().ToString("N"), "SmartSLRArg");
            Directory.CreateDirectory(dir);
            foreach (string f in new[] { "SmartLicenseReaderProgramArg.exe", "SLR.dll" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(dir, f));
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(dir, "SmartLicenseReaderProgramArg.exe") + "\"" + arguments) { UseShellExecute = false };
            // MONO_IOMAP=all makes Mono match paths case-insensitively and accept backslashes as
            // separators.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(psi))
            {
                // The program shows a message box on error and would wait for it.
                if (!p.WaitForExit(60000)) { p.Kill(); throw new TimeoutException("no exit (error box?)"); }
                Assert.Equal(0, p.ExitCode);
            }
            return dir;
        }

        [Fact]
        public void ClientSocketRun_WritesNotActivatedLicenseThatClientSocketReads()
        {
            // 002 (SmartLicenseData.FindLicenseInfo) passes this string and reads SmartSLRArg\License.xml.
            string file = Path.Combine(Run(" \" ProgramName = TouchPOS; LicenseFileName = License\" "), "License.xml");
            SmartLicenseData data;
            using (var sr = new StreamReader(file))
                data = (SmartLicenseData)new XmlSerializer(typeof(SmartLicenseData)).Deserialize(sr);
            Assert.False(data.ProductIsActivate);

            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(root, "002_SmartIMSClientSocket"))) root = Path.GetDirectoryName(root);
            string vb = File.ReadAllText(Path.Combine(root, "002_SmartIMSClientSocket", "src", "SmartLicenseData.vb"));
            Dictionary<string, string> declared = Regex.Matches(vb, @"Public Property (\w+)\(\) As (\w+)").Cast<Match>()
                .ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);
            XElement xml = XElement.Load(file);
            // Turning every \n into \r makes the match end at the line break in both CRLF and LF
            // files. The root element name must therefore be the whole class name, not just a
            // prefix of it.
            Assert.Contains("Public Class " + xml.Name.LocalName + "\r", vb.Replace("\n", "\r"));
            Assert.All(xml.Elements(), e => Assert.Contains(e.Name.LocalName, declared.Keys));
            var vbType = new Dictionary<Type, string> { { typeof(bool), "Boolean" }, { typeof(int), "Integer" }, { typeof(DateTime), "Date" }, { typeof(string), "String" } };
            // Comparing "Name As Type" strings makes a failure show which property differs. A
            // property missing from the VB file shows as "?", and a C# type outside the four
            // mapped ones throws KeyNotFoundException.
            foreach (PropertyInfo p in typeof(SmartLicenseData).GetProperties(BindingFlags.Public | BindingFlags.Instance))
                Assert.Equal(p.Name + " As " + vbType[p.PropertyType], p.Name + " As " + (declared.TryGetValue(p.Name, out string t) ? t : "?"));
        }

        /// <summary>
        /// The cases cover a trailing semicolon, repeated keys where the last one (B) names the
        /// file, no LicenseFileName at all (giving License.xml), and two separate unquoted
        /// arguments.
        /// </summary>
        [Theory]
        [InlineData("\"ProgramName=TouchPOS;LicenseFileName=Out;\"", "Out.xml")]
        [InlineData("\"Edition=Full;LicenseFileName=A;licensefilename=C;LicenseFileName=B\"", "B.xml")]
        [InlineData("ProgramName=TouchPOS", "License.xml")]
        [InlineData("ProgramName=TouchPOS LicenseFileName=Apart", "Apart.xml")]
        public void Arguments_NameTheFileWritten(string arguments, string expected)
        {
            // Exactly one .xml file must appear, with the expected name.
            Assert.Equal(new[] { expected }, Directory.GetFiles(Run(" " + arguments), "*.xml").Select(Path.GetFileName));
        }
    }
}
