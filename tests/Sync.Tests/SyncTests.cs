using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Threading;
using Nano.Ext.Error;
using Nano.Json;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Api;
using Sync.Common;
using Sync.Controls;
using Sync.Cores;
using Sync.Models;
using Xunit;

namespace Sync.Tests
{
    /// <summary>
    /// Drives SyncManager as 012's service does, against the folder cloud disk (stubs/Netdisk).
    /// </summary>
    public class SyncTests : IDisposable, IEventHandler
    {
        readonly string Root = Path.Combine(Path.GetTempPath(), "sync-tests-" + Guid.NewGuid().ToString("N"));
        readonly List<SyncManager> Managers = new List<SyncManager>();
        readonly List<SyncEvent> Events = new List<SyncEvent>();

        public bool HandleEvent(SyncEvent evt)
        {
            lock (Events) Events.Add(evt);
            return true;
        }

        SyncManager Start(bool allPath = false)
        {
            Environment.SetEnvironmentVariable("CALVINOR_DISK", Path.Combine(Root, "disk"));
            var cfg = new SyncSettings();
            cfg.FromJson(JNode.Parse("{path: '" + Path.Combine(Root, "meta") + "', server: {host: 'disk.test', port: 80, protocol: 'http', headers: {}},"
                + "user: {id: 1, name: 'u', nickname: 'u', token: 'u'}, isAllPath: " + (allPath ? "true" : "false") + "}"));
            CalviNor.Init(cfg.Server);
            CalviNor.Agent.Context.Pathable = cfg.NewPath;
            CalviNor.SetToken(cfg.User.Token);
            cfg.Path = XPath.EnableSubDirectory(cfg.Path, cfg.Server.Host);
            var manager = new SyncManager { Handler = this };
            manager.Init(cfg);
            manager.Start();
            Managers.Add(manager);
            return manager;
        }

        SyncSchedule2 Add(SyncManager manager, string dir, string uri, SyncType st, ScheduleType sst = ScheduleType.RealTime, long ssv = 0)
        {
            var path = Directory.CreateDirectory(Path.Combine(Root, dir)).FullName;
            var xuri = XUri.Parse(uri);
            CalviNor.Agent.fs.MkdirByPath(xuri.Id, xuri.Path);
            var ss = manager.CreateSchedule(path, dir, xuri, st, sst, ssv, path);
            manager.CreateSync(ss);
            return ss;
        }

        string Local(string dir, string path)
        {
            return Path.Combine(Root, dir, path);
        }

        static Nano.Xapi.Netdisk.Model.NdFsListResponse.Item Remote(string path)
        {
            return CalviNor.Agent.fs.InfoByPath(0, path).Item;
        }

        static string Sha1(string file)
        {
            using (var s = File.OpenRead(file))
                return Convert.ToBase64String(SHA1.Create().ComputeHash(s));
        }

        static string Stor(string file)
        {
            using (var s = File.OpenRead(file))
                return XCrypt.ToUrlBase64(XStor.Calc(s, 8388608, XUfa.EMPTY, null));
        }

        class Source : XUfa.IUploadPartDelegate
        {
            public byte[] Data;

            public int OnReadPart(int index, int pos, int length, byte[] buffer, int offset)
            {
                Array.Copy(Data, (long)index * 8388608 + pos, buffer, offset, length);
                return length;
            }

            public void OnProgress(int index, int pos)
            {
            }
        }

        /// <summary>Puts data at path on the cloud disk as another client would.</summary>
        static void PutRemote(string path, byte[] data)
        {
            var src = new Source { Data = data };
            var parts = XUfa.MakeAllParts(data.Length, 8388608, src.OnReadPart);
            var rsp = CalviNor.Agent.fs.RequestUploadByPath(0, path, true, true, data.Length, XTime.UtcNow, XTime.UtcNow, parts, false);
            if (rsp.Existed) return;
            var ids = parts.Select((x, i) => CalviNor.ufa.UploadPart(rsp.Nodes[0].Addr, rsp.UploadId, i, x.Size, 1048576, x.Sha1, src).CommitId).ToList();
            Assert.True(CalviNor.Agent.fs.CommitUploadByPath(0, path, true, true, data.Length, rsp.UploadId, XTime.UtcNow, XTime.UtcNow, ids, false).Succeeded);
        }

        static byte[] Big()
        {
            var data = new byte[9 * 1024 * 1024];
            new Random(9).NextBytes(data);
            return data;
        }

        static void Until(Func<bool> done, int ms = 200)
        {
            var sw = Stopwatch.StartNew();
            while (!done())
            {
                Assert.True(sw.Elapsed.TotalSeconds < 60, "timed out");
                Thread.Sleep(ms);
            }
        }

        public void Dispose()
        {
            foreach (var m in Managers)
                m.Uninit();
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }

        [Fact]
        public void UpPairBringsRemoteInStep()
        {
            var m = Start();
            Directory.CreateDirectory(Local("up", "d"));
            File.WriteAllText(Local("up", "d/a.txt"), "a");
            File.WriteAllText(Local("up", "b.txt"), "b");
            Add(m, "up", "gid:0/up", SyncType.Up);
            Until(() => Remote("/up/d/a.txt") != null && Remote("/up/b.txt") != null);
            Assert.Equal(Stor(Local("up", "d/a.txt")), Remote("/up/d/a.txt").Stor);

            File.WriteAllText(Local("up", "d/a.txt"), "changed");
            Directory.CreateDirectory(Local("up", "e"));
            Until(() => Remote("/up/e") != null && Remote("/up/d/a.txt").Size == 7);
            Assert.Equal(Stor(Local("up", "d/a.txt")), Remote("/up/d/a.txt").Stor);
        }

        [Fact]
        public void DownloadOverEditedFileKeepsTheEdit()
        {
            var m = Start();
            var ss = Add(m, "edit", "gid:0/edit", SyncType.Both);
            File.WriteAllText(Local("edit", "x.txt"), "old");
            Until(() => Remote("/edit/x.txt") != null && ss.ToStatus() == SyncStatus.Completed);
            ss.Disable();
            File.WriteAllText(Local("edit", "x.txt"), "mine");
            PutRemote("/edit/x.txt", new byte[] { 116, 104, 101, 105, 114, 115 });
            ss.Enable();
            Until(() => File.ReadAllText(Local("edit", "x.txt")) == "theirs");
            Assert.Contains(Directory.GetFiles(Local("edit", ".calvinor-sync/backup"), "x.*", SearchOption.AllDirectories), x => File.ReadAllText(x) == "mine");
        }

        [Fact]
        public void InitReloadsPairsAndAddRejectsOverlap()
        {
            var m = Start();
            var ss = Add(m, "pair", "gid:0/pair", SyncType.Both);
            Assert.True(Directory.Exists(Local("pair", ".calvinor-sync")));
            Assert.Equal("LERR_DATA_ENGINE_PATH_HAS_PARENT", Assert.Throws<XError>(() => Add(m, "pair/sub", "gid:0/other", SyncType.Both)).Stat);
            Assert.Equal("LERR_DATA_ENGINE_URI_HAS_PARENT", Assert.Throws<XError>(() => Add(m, "other", "gid:0/pair/sub", SyncType.Both)).Stat);

            m.Uninit();
            Managers.Remove(m);
            Assert.True(File.Exists(Path.Combine(Root, "meta", "disk.test", "u1", "meta.dat")));
            Assert.Equal(ss.Id, Start().ListSchedules().Single().Id);
        }

        [Fact]
        public void DownPairBringsLocalInStep()
        {
            var m = Start();
            PutRemote("/down/d/a.txt", new byte[] { 97 });
            PutRemote("/down/c", new byte[] { 99 });
            PutRemote("/down/big.bin", Big());
            var ss = Add(m, "down", "gid:0/down", SyncType.Down);
            Until(() => File.Exists(Local("down", "d/a.txt")) && File.Exists(Local("down", "c")) && File.Exists(Local("down", "big.bin")));
            Assert.Equal(Convert.ToBase64String(SHA1.Create().ComputeHash(Big())), Sha1(Local("down", "big.bin")));

            PutRemote("/down/d/a.txt", new byte[] { 98, 98 });
            CalviNor.Agent.fs.RmByPath(0, "/down/c");
            CalviNor.Agent.fs.MkdirByPath(0, "/down/c");
            CalviNor.Agent.fs.RmByPath(0, "/down/big.bin");
            Until(() => File.ReadAllText(Local("down", "d/a.txt")) == "bb" && Directory.Exists(Local("down", "c")));
            Assert.NotEmpty(Directory.GetFiles(Local("down", ".calvinor-sync/backup"), "*", SearchOption.AllDirectories));
            long total;
            Assert.Contains(ss.ListRecords(0, 100, out total), x => x.Path == "d/a.txt" || x.Path == "./d/a.txt");
            Until(() => { lock (Events) return Events.Any(x => x.Type == EventType.Pull); });
        }

        [Fact]
        public void BothPairBringsBothSidesInStep()
        {
            var m = Start(true);
            PutRemote("/both/r.txt", new byte[] { 114 });
            Directory.CreateDirectory(Local("both", "d"));
            File.WriteAllBytes(Local("both", "d/big.bin"), Big());
            Add(m, "both", "gid:0/both", SyncType.Both);
            Until(() => File.Exists(Local("both", "r.txt")) && Remote("/both/d/big.bin") != null);
            Assert.Equal(Stor(Local("both", "d/big.bin")), Remote("/both/d/big.bin").Stor);

            File.Delete(Local("both", "d/big.bin"));
            CalviNor.Agent.fs.RmByPath(0, "/both/r.txt");
            Until(() => Remote("/both/d/big.bin") == null && !File.Exists(Local("both", "r.txt")));
        }

        [Fact]
        public void EnableDisableChangeAndRemoveTakeEffect()
        {
            var m = Start();
            var ss = Add(m, "ctl", "gid:0/ctl", SyncType.Both, ScheduleType.Interval, 3600000);
            Until(() => ss.ToStatus() == SyncStatus.Completed);
            ss.Disable();
            Assert.False(ss.Enabled);
            File.WriteAllText(Local("ctl", "x.txt"), "x");
            ss.ChangeScheduleType(ScheduleType.RealTime, 0);
            ss.Enable();
            Assert.Equal("LERR_ENGINE_RUNNING", Assert.Throws<XError>(() => m.RemoveSchedule(ss)).Stat);
            Until(() => Remote("/ctl/x.txt") != null);

            ss.Disable();
            m.CleanSync(ss);
            m.RemoveSchedule(ss);
            Assert.False(Directory.Exists(Local("ctl", ".calvinor-sync")));
            Assert.Empty(m.ListSchedules());
        }

        [Fact]
        public void PausedSyncResumes()
        {
            var m = Start();
            var ss = Add(m, "pause", "gid:0/pause", SyncType.Both);
            Until(() => ss.ToStatus() == SyncStatus.Completed);
            ss.PostMessage(new Message("ss.Pause"));
            Until(() => ss.Looper.IsPaused);

            File.WriteAllText(Local("pause", "x.txt"), "x");
            var resume = new Message("ss.Resume");
            ss.PostMessage(resume);
            resume.Wait();
            Until(() => Remote("/pause/x.txt") != null);

            // paused again, it is disabled without a hang
            ss.PostMessage(new Message("ss.Pause"));
            Until(() => ss.Looper.IsPaused);
            Assert.True(System.Threading.Tasks.Task.Run(() => ss.Disable()).Wait(10000));
            Assert.False(ss.Enabled);
        }

        [Fact]
        public void MemoryRemoteTreeMovesAFileWholeOrNotAtAll()
        {
            var ss = Add(Start(), "mem", "gid:0/mem", SyncType.Up);
            var rfs = new Sync.Impls.MRfs(ss) { Root = new Sync.Impls.MRFI { Name = "Root" } };
            Func<string, XUri> uri = p => XUri.Parse("gid:0/mem/" + p);
            RFileInfo rfi;
            foreach (var p in new[] { "a/f.txt", "a/h.txt", "b/g.txt" })
                rfs.Create(uri(p), 0, 0, 1, 0, 0, 0, 0);

            Assert.True(rfs.MoveFileTo(uri("a/f.txt"), out rfi, uri("b/f.txt")).Succeed());
            Assert.True(rfs.RemoveFile(uri("b/f.txt")).Succeed());
            Assert.Null(rfs.GetInfo(uri("b/f.txt")));
            // onto a taken name: the source stays as it was
            Assert.False(rfs.MoveFileTo(uri("a/h.txt"), out rfi, uri("b/g.txt")).Succeed());
            Assert.Equal("h.txt", rfs.GetInfo(uri("a/h.txt")).Name);
        }

        [Fact]
        public void DailyScheduleWaitsForNextDay()
        {
            var m = Start();
            File.WriteAllText(Directory.CreateDirectory(Path.Combine(Root, "daily")).FullName + "/x.txt", "x");
            var ss = Add(m, "daily", "gid:0/daily", SyncType.Both, ScheduleType.Regular, XTime.UtcNow - XTime.UtcToday);
            Until(() => Remote("/daily/x.txt") != null && ss.ToStatus() == SyncStatus.Completed);
            Assert.Equal(5000, ss.CalcDelay());
            Assert.True(ss.NextTime > XTime.UtcToday + 86400000 - 1);

            // and still after a restart
            m.Uninit();
            Managers.Remove(m);
            Assert.Equal(5000, Start().ListSchedules().Single().CalcDelay());
        }

        [Fact]
        public void StoppedTransferResumes()
        {
            var m = Start();
            var data = new byte[96 * 1024 * 1024];
            new Random(40).NextBytes(data);
            File.WriteAllBytes(Directory.CreateDirectory(Path.Combine(Root, "resume")).FullName + "/big.bin", data);
            // a daily pair that is due now; disabling it mid-transfer returns though its next run is tomorrow
            var ss = Add(m, "resume", "gid:0/resume", SyncType.Up, ScheduleType.Regular, XTime.UtcNow - XTime.UtcToday);
            var parts = Path.Combine(Root, "disk", "disk.test", "parts");
            Until(() => Directory.Exists(parts) && Directory.GetFiles(parts).Length > 0, 2);
            Assert.True(System.Threading.Tasks.Task.Run(() => ss.Disable()).Wait(30000), "Disable hangs");
            var sent = Directory.GetFiles(parts).ToDictionary(x => x, File.GetLastWriteTimeUtc);
            Assert.Null(Remote("/resume/big.bin"));

            ss.ChangeScheduleType(ScheduleType.RealTime, 0);
            ss.Enable();
            Until(() => Remote("/resume/big.bin") != null);
            Assert.Equal(Stor(Local("resume", "big.bin")), Remote("/resume/big.bin").Stor);
            Assert.All(sent, x => Assert.Equal(x.Value, File.GetLastWriteTimeUtc(x.Key)));
        }
    }
}
