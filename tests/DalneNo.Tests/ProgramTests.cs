using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace DalneNo.Tests
{
    public class ProgramTests
    {
        const string KeyName = @"SOFTWARE\Evriza PDF Creator (Printer)";

        // Mono keeps the registry under $HOME/.mono/registry and reads HOME once at start-up, so build.sh
        // starts the runner with HOME set to a fresh temporary folder; the program inherits it.
        static readonly string Dir = Path.GetDirectoryName(typeof(ProgramTests).Assembly.Location);

        static void RunProgram()
        {
            var exe = Path.Combine(Dir, "DalneNo.exe");
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false };
            using (var p = Process.Start(psi))
            {
                Assert.True(p.WaitForExit(60000));
                Assert.Equal(0, p.ExitCode);
            }
        }

        [Fact]
        public void WritesThePrinterSettings()
        {
            Registry.CurrentUser.DeleteSubKeyTree(KeyName, false);
            RunProgram();
            using (var key = Registry.CurrentUser.OpenSubKey(KeyName))
            {
                Assert.NotNull(key);
                Assert.Equal(Dir, key.GetValue("InstallPath"));
                Assert.Equal("1", key.GetValue("BypassSaveAs"));
                Assert.Equal("\"" + Path.Combine(Dir, "evriza_toolbar.exe") + "\" \"%1\"", key.GetValue("EXE"));
                Assert.Equal(DateTime.Today.ToString("yyyy-MM-dd"), key.GetValue("VersionDate"));
                var local = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\";
                Assert.Equal(local, key.GetValue("LocalAppData"));
                Assert.Equal(local + "temp\\", key.GetValue("OutputFile"));
                Assert.Equal("1", key.GetValue("ViewPDF"));
            }
        }

        [Fact]
        public void KeepsAnExistingVersionDate()
        {
            using (var key = Registry.CurrentUser.CreateSubKey(KeyName))
                key.SetValue("VersionDate", "2001-02-03");
            RunProgram();
            using (var key = Registry.CurrentUser.OpenSubKey(KeyName))
                Assert.Equal("2001-02-03", key.GetValue("VersionDate"));
        }
    }
}
