using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Microsoft.Win32;
using Xunit;

namespace PelroRen.Tests
{
    // Each test runs PelroRen.exe from its start, with HOME (and so LocalAppData) in a fresh folder and the
    // update-server stand-in as its http_proxy.
    public class ProgramTests : IDisposable
    {
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
        readonly string root = Path.Combine(Path.GetTempPath(), "pelroren-" + Guid.NewGuid().ToString("N"));
        readonly string site, evriza;
        readonly int port;
        readonly Process server;

        public ProgramTests()
        {
            // the operating system's name, which SendStats reads and Mono's registry lacks; flushed, as Mono writes a
            // key to disk only on a timer or at exit, and PelroRen.exe reads it from there
            using (var key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion"))
            {
                key.SetValue("ProductName", "Debian GNU/Linux");
                key.Flush();
            }
            site = Path.Combine(root, "site", "evriza.example");
            evriza = Path.Combine(root, "home", ".local", "share", "Evriza");
            Directory.CreateDirectory(Path.Combine(evriza, "Temp"));
            Directory.CreateDirectory(Path.Combine(site, "files"));
            Directory.CreateDirectory(Path.Combine(site, "update"));
            Directory.CreateDirectory(Path.Combine(root, "site", "www.google.com"));
            File.WriteAllText(Path.Combine(root, "site", "www.google.com", "index.html"), "");
            File.WriteAllText(Path.Combine(site, "3versionchk.php"), "free");
            File.WriteAllText(Path.Combine(site, "update", "savestatsn.php"), "");
            File.WriteAllText(Path.Combine(site, "update", "version10t.txt"), "");
            File.WriteAllText(Path.Combine(site, "update", "version.txt"), "DC2099_01_01 update/DC2099_01_01.exe\n");
            File.WriteAllText(Path.Combine(site, "update", "specialoffer.txt"), "2026-12-01+30\n");
            File.Copy(Path.Combine(Bin, "EvrizaServer.exe"), Path.Combine(site, "update", "DC2099_01_01.exe"));

            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            server = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "EvrizaServer.exe") + "\" \"" + Path.Combine(root, "site") + "\" " + port) { UseShellExecute = false });
            for (int i = 0; ; i++)
            {
                try { new TcpClient("127.0.0.1", port).Close(); break; }
                catch (SocketException) { Assert.True(i < 100); Thread.Sleep(100); }
            }
        }

        public void Dispose()
        {
            server.Kill();
            server.WaitForExit();
        }

        string Requests { get { return File.ReadAllText(Path.Combine(root, "site", "requests.log")); } }

        // writes the add-in's INI file, runs the program and returns the INI it leaves
        string Run(string ini)
        {
            string path = Path.Combine(evriza, "Evriza.ini");
            File.WriteAllText(path, ini);
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "PelroRen.exe") + "\"") { UseShellExecute = false };
            psi.EnvironmentVariables["HOME"] = Path.Combine(root, "home");
            psi.EnvironmentVariables.Remove("XDG_DATA_HOME");
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            psi.EnvironmentVariables["http_proxy"] = "http://127.0.0.1:" + port;
            using (var p = Process.Start(psi))
            {
                Assert.True(p.WaitForExit(60000));
                Assert.Equal(0, p.ExitCode);
            }
            return File.ReadAllText(path);
        }

        [Fact]
        public void AnInvalidReplyMakesAnEmptyKeyFree()
        {
            File.WriteAllText(Path.Combine(site, "3versionchk.php"), "Invalid email or password");
            Assert.Contains("Key=free", Run("[Product]\nKey=\n"));
        }

        [Fact]
        public void DownloadsTheListedFilesAndFetchesAChangedOneAgain()
        {
            string served = Path.Combine(site, "files", "brief.dot"), local = Path.Combine(evriza, "brief.dot");
            File.WriteAllText(served, "one");
            File.SetLastWriteTime(served, new DateTime(2026, 11, 1, 10, 0, 0));
            Run("");
            Assert.Equal("one", File.ReadAllText(local));
            Assert.Equal(new DateTime(2026, 11, 1, 10, 0, 0), File.GetLastWriteTime(local));

            File.WriteAllText(served, "two");
            File.SetLastWriteTime(served, new DateTime(2026, 11, 2, 10, 0, 0));
            Run("");
            Assert.Equal("two", File.ReadAllText(local));
        }

        [Fact]
        public void ADueCheckSendsTheStatisticsAndStartsTheNewerVersion()
        {
            string ini = Run("[Reclame]\nCount=3\n");
            Assert.Contains("/update/savestatsn.php?", Requests);
            string started = Path.Combine(evriza, "Temp", "DC2099_01_01.exe.log");
            for (int i = 0; !File.Exists(started) && i < 300; i++) { Thread.Sleep(100); }
            Assert.Equal("started /silent", File.ReadAllText(started).Trim());
            Assert.Contains("Checkdated=" + DateTime.Now.ToString("dd-MM-yyyy"), ini);
            Assert.Contains("Count=0", ini);
            Assert.Contains("Nextdate=", ini);
        }

        [Fact]
        public void ACheckThatIsNotDueSendsNothing()
        {
            string checkdated = "25-12-" + (DateTime.Today.Year - 1);
            Assert.Contains("Checkdated=" + checkdated, Run("[Run]\nCheckdated=" + checkdated + "\n"));
            Assert.DoesNotContain("savestatsn.php", Requests);
            Assert.False(File.Exists(Path.Combine(evriza, "Temp", "DC2099_01_01.exe")));
        }
    }
}
