using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using DesktopClient;
using Nano.Json;
using Nano.Xapi.Netdisk;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sync.Win.Service.Tests
{
    /// <summary>
    /// Runs Sync.Win.Service.exe as the desktop client stand-in does, against the folder cloud disk (stubs/Netdisk).
    /// </summary>
    public class ServiceTests : IDisposable
    {
        readonly string Root = Path.Combine(Path.GetTempPath(), "sync-win-tests-" + Guid.NewGuid().ToString("N"));
        static readonly string Exe = typeof(MainServer).Assembly.Location;
        ServiceSide Side;

        void Start(string type = "pipes")
        {
            // The service inherits the disk folder from this process.
            Environment.SetEnvironmentVariable("CALVINOR_DISK", Path.Combine(Root, "disk"));
            CalviNor.Init(new ServerConfig { Host = "disk.test" });
            Side = new ServiceSide();
            Assert.True(Side.Start(Exe, type, Path.Combine(Root, "svc")));
            Assert.Equal("OK", Stat(Send("InitSync", new
            {
                path = Path.Combine(Root, "meta"),
                server = new { host = "disk.test", port = 80, protocol = "http", headers = new { } },
                user = new { id = 1, name = "u", nickname = "u", token = "u" }
            })));
        }

        JNode Send(string action, object data)
        {
            return Side.Send(JNode.Create(new { action, data }).Dump());
        }

        static string Stat(JNode reply)
        {
            return (string)reply["stat"];
        }

        JNode Add(string dir, string remote, string st, string sst, long ssv = 0)
        {
            var path = Directory.CreateDirectory(Path.Combine(Root, dir)).FullName;
            return Send("AddSync", new { uid = 1, ssv, path, name = dir, uri = "gid:0" + remote, fullpath = remote, st, sst });
        }

        /// <summary>
        /// An Up pair of a local a.txt, once the file is on the cloud disk; its sync id.
        /// </summary>
        string SyncedUpPair()
        {
            CalviNor.Agent.fs.MkdirByPath(0, "/up");
            Local("up", "a.txt", "a");
            var sync = Add("up", "/up", "Up", "RealTime");
            Assert.Equal("OK", Stat(sync));
            Until(() => Remote("/up/a.txt"));
            return (string)sync["data"]["id"];
        }

        string Local(string dir, string name, string text = null)
        {
            var path = Path.Combine(Directory.CreateDirectory(Path.Combine(Root, dir)).FullName, name);
            if (text != null)
                File.WriteAllText(path, text);
            return path;
        }

        static bool Remote(string path)
        {
            return CalviNor.Agent.fs.InfoByPath(0, path).Item != null;
        }

        static void Until(Func<bool> done)
        {
            var sw = Stopwatch.StartNew();
            while (!done())
            {
                Assert.True(sw.Elapsed.TotalSeconds < 60, "timed out");
                Thread.Sleep(200);
            }
        }

        public void Dispose()
        {
            // a service that doesn't end within 30 s after exit is killed, so a failed test can't hang the run
            if (Side != null && !Side.ServiceProcess.HasExited && !Task.Run(() => Side.Stop()).Wait(30000))
                Side.ServiceProcess.Kill();
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }

        [Theory]
        [InlineData("pipes")]
        [InlineData("tcp")]
        public void UpPairSyncsAndExitEndsTheService(string type)
        {
            Start(type);
            var id = SyncedUpPair();
            Assert.Equal("Up", (string)Send("GetSync", new { syncId = id })["data"]["st"]);
            Assert.Contains(id, Send("ListSyncs", null)["data"].Dump());

            Assert.Equal(0, Side.Stop());
            Assert.True(Side.Destroyed.WaitOne(0));
            Assert.True(Directory.Exists(Path.Combine(Root, "svc", "log")));
        }

        [Fact]
        public void TheDiskKeepsEveryChangeOfTwoProcesses()
        {
            Start();
            // two pairs of the service upload the same contents while this process makes folders
            foreach (var dir in new[] { "one", "two" })
            {
                for (int i = 0; i < 12; i++)
                    Local(dir, i + ".txt", "same " + i);
                CalviNor.Agent.fs.MkdirByPath(0, "/" + dir);
                Assert.Equal("OK", Stat(Add(dir, "/" + dir, "Up", "RealTime")));
            }
            int made = 0;
            Until(() =>
            {
                CalviNor.Agent.fs.MkdirByPath(0, "/made/" + made++);
                return Enumerable.Range(0, 12).All(i => Remote("/one/" + i + ".txt") && Remote("/two/" + i + ".txt"));
            });
            for (int i = 0; i < made; i++)
                Assert.True(Remote("/made/" + i), "/made/" + i);
            lock (Side.Pops)
                Assert.Empty(Side.Pops);
        }

        [Fact]
        public void WrongArgumentCountStartsNothing()
        {
            var p = Process.Start(new ProcessStartInfo(Exe, "start pipes client " + Root + " extra") { UseShellExecute = false });
            Assert.True(p.WaitForExit(30000));
            Assert.False(Directory.Exists(Path.Combine(Root, "log")));
        }

        [Fact]
        public void AnUnknownCommandEndsWithItsErrorCode()
        {
            var p = Process.Start(new ProcessStartInfo(Exe, "stop pipes client " + Root) { UseShellExecute = false });
            Assert.True(p.WaitForExit(30000));
            Assert.Equal(-2 & 0xff, p.ExitCode);
        }

        [Fact]
        public void AddSyncRejectsAnUnknownSyncOrScheduleType()
        {
            Start();
            CalviNor.Agent.fs.MkdirByPath(0, "/up");
            Assert.Equal("LERR_SM_SYNCTYPE_NOTVALID", Stat(Add("up", "/up", "Sideways", "RealTime")));
            Assert.Equal("LERR_SM_SYNC_SCHEDULE_TYPE_NOTVALID", Stat(Add("up", "/up", "Up", "Hourly")));
            Assert.Equal("[]", Send("ListSyncs", null)["data"].Dump());
        }

        [Fact]
        public void RemoveSyncIsRefusedWhileEnabledAndTheRemoteComesDown()
        {
            Start();
            var id = SyncedUpPair();

            Assert.Equal("LERR_ENGINE_RUNNING", Stat(Send("RemoveSync", new { syncId = id, withUserData = false })));
            Assert.Equal("OK", Stat(Send("DisableSync", new { syncId = id })));
            Assert.Equal("OK", Stat(Send("RemoveSync", new { syncId = id, withUserData = true })));
            var missing = Send("GetSync", new { syncId = id });
            Assert.Equal("LERR_ENGINE_NOT_FOUND", Stat(missing));
            Assert.Equal("同步任务未找到", (string)missing["message"]);

            // The pair's remote folder is free again for a download pair.
            Assert.Equal("OK", Stat(Add("down", "/up", "Down", "Interval", 5)));
            Until(() => File.Exists(Local("down", "a.txt")) && File.ReadAllText(Local("down", "a.txt")) == "a");
        }

        [Fact]
        public void BothPairSyncsAndIsDisabledEnabledAndChanged()
        {
            Start();
            CalviNor.Agent.fs.MkdirByPath(0, "/both");
            Local("both", "b.txt", "b");
            var id = (string)Add("both", "/both", "Both", "Regular")["data"]["id"];
            Until(() => Remote("/both/b.txt"));

            Assert.Equal("OK", Stat(Send("DisableSync", new { syncId = id })));
            Assert.False((bool)Send("GetSync", new { syncId = id })["data"]["enabled"]);
            Assert.Equal("OK", Stat(Send("EnableSync", new { syncId = id })));
            Assert.Equal("LERR_ENGINE_ENABLED", Stat(Send("EnableSync", new { syncId = id })));
            Assert.Equal("OK", Stat(Send("ChangeSync", new { syncId = id, sst = "Interval", ssv = 60 })));
            Assert.Equal("LERR_SM_SYNC_SCHEDULE_TYPE_NOTVALID", Stat(Send("ChangeSync", new { syncId = id, sst = "Hourly", ssv = 60 })));
            Assert.True((bool)Send("GetSync", new { syncId = id })["data"]["enabled"]);
        }

        [Fact]
        public void RecordsOfTheSyncedFileAreListedReadAndDeleted()
        {
            Start();
            var id = SyncedUpPair();
            Until(() => (long)Send("ListRecords", new { syncId = id, pageIndex = 0, pageSize = 10 })["data"]["total"] == 1);

            var rec = Send("GetRecord", new { syncId = id, path = "a.txt" })["data"];
            Assert.Equal("UpRFileCreated", (string)rec["op"]);
            Assert.Equal("gid:0/up/a.txt", (string)rec["uri"]);
            Assert.Equal("OK", Stat(Send("DeleteRecord", new { syncId = id, path = "a.txt" })));
            Assert.Equal(0, (long)Send("ListRecords", new { syncId = id, pageIndex = 0, pageSize = 10 })["data"]["total"]);
            Assert.Equal("OK", Stat(Send("ResumeCurrentSync", new { syncId = id })));
        }

        [Fact]
        public void AFailedPairShowsASyncPop()
        {
            Start();
            var id = (string)Add("gone", "/gone", "Down", "RealTime")["data"]["id"];
            Until(() => { lock (Side.Pops) return Side.Pops.Count > 0; });
            var pop = Side.Pops[0];
            Assert.Equal(id, (string)pop["syncId"]);
            Assert.Equal("Abort", (string)pop["type"]);
            Assert.Equal("LERR_RFS_INVALIED_ROOT", (string)pop["stat"]);
        }

        [Fact]
        public void UnknownActionIsNotSupportedAndUninitSyncStops()
        {
            Start();
            Assert.Equal("IPC_NOT_SUPPORTED", Stat(Send("FormatDisk", null)));
            Assert.Equal("OK", Stat(Send("UninitSync", null)));
        }
    }
}
