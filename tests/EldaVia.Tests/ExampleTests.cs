using System;
using System.Diagnostics;
using System.IO;
using CalvinorPPTPlugin_x64.Tests;
using Xunit;

namespace EldaVia.Tests
{
    /// <summary>
    /// The command library through its example program, against the desktop client stand-in.
    /// </summary>
    public class ExampleTests : IDisposable
    {
        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "EldaVia.Tests")).FullName;
        readonly string disk = "disk" + Guid.NewGuid().ToString("N");
        readonly string report = Path.Combine(Dir, "report.txt");
        Process client;

        public ExampleTests()
        {
            File.WriteAllText(report, "report");
        }

        void StartClient(string option = "")
        {
            client = Client.StartAddinSide(disk, option);
        }

        static string[] Example(string arguments)
        {
            Process example = Client.Start("EldaViaExample.exe", arguments);
            string output = example.StandardOutput.ReadToEnd();
            example.WaitForExit();
            return output.Replace("\r", "").TrimEnd().Split('\n');
        }

        public void Dispose()
        {
            if (client != null && !client.HasExited)
                client.Kill();
        }

        [Fact]
        public void UploadsAndSharesWithAPassword()
        {
            StartClient();

            string[] lines = Example("\"" + report + "\"");

            Assert.Equal("ping: OK", lines[0]);
            Assert.StartsWith("create_upload: ", lines[1]);
            Assert.Equal("query_upload: OK", lines[2]);
            Assert.StartsWith("  " + report + " -> /report.txt (status 5, gid ", lines[3]);
            Assert.Equal("create_share, query_share: OK", lines[4]);
            Assert.Matches("^" + new Uri(Client.Stored(disk, "/report.txt")).AbsoluteUri + @" 密码:\d{4} 过期时间:\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", lines[5]);
            Assert.Equal("report", File.ReadAllText(Client.Stored(disk, "/report.txt")));
        }

        [Fact]
        public void AnUploadAndShareGetsALinkWithoutAPassword()
        {
            StartClient();

            string[] lines = Example("--share \"" + report + "\"");

            Assert.StartsWith("create_upload_and_share: ", lines[1]);
            Assert.Equal("create_upload_share, query_share: OK", lines[4]);
            Assert.Matches("^" + new Uri(Client.Stored(disk, "/report.txt")).AbsoluteUri + @" 过期时间:\S+ \S+$", lines[5]);
        }

        [Fact]
        public void AFileThatCannotBeUploadedGetsNoLink()
        {
            StartClient();

            string[] lines = Example("\"" + Path.Combine(Dir, "missing.txt") + "\"");

            Assert.EndsWith("(status 4, gid 0)", lines[3]);
            Assert.Equal("create_share, query_share: ERR_SHARE_FAILED", lines[4]);
        }

        [Fact]
        public void NotLoggedInBringsTheClientsMainWindowForward()
        {
            StartClient("--not-logged-in");

            Assert.Equal("create_upload: ERR_CLIENT_NOT_LOGINED", Example("\"" + report + "\"")[1]);
            client.Kill();
            client.WaitForExit();
            Assert.Contains("\"action\":\"show_main_win\"", client.StandardOutput.ReadToEnd());
        }

        [Fact]
        public void NoClientGetsNoAnswerToItsPing()
        {
            Assert.Equal(new[] { "ping: no answer from the client" }, Example("\"" + report + "\""));
        }
    }
}
