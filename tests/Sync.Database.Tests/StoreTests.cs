using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Nano.Json;
using Sync.Common;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sync.Database.Tests
{
    public class StoreTests : IDisposable
    {
        readonly string Dir = Path.Combine(Path.GetTempPath(), "sync-db-" + Guid.NewGuid());
        DataManager Dm = new DataManager();

        public StoreTests()
        {
            StoreFactory.Instance.Type = StoreType.Xml;
            Dm.Init(7, Dir);
        }

        public void Dispose()
        {
            Dm.Uninit();
            StoreFactory.Instance.Type = StoreType.Xml;
        }

        [Fact]
        public void FirstCommitSuitesPass()
        {
            var exe = Path.Combine(Path.GetDirectoryName(typeof(StoreTests).Assembly.Location), "SyncDatabase.InternalTest.exe");
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
            using (var p = Process.Start(psi))
            {
                var output = p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(120000));
                Assert.Contains("7 passed, 0 failed", output);
                Assert.Equal(0, p.ExitCode);
            }
        }

        [Fact]
        public void MainStoreKeepsSyncPairsAcrossARestart()
        {
            Assert.True(File.Exists(Path.Combine(Dir, "u7", "meta.dat")));
            var meta = Dm.Store.Meta;
            meta.AddSync("A", "a", XUri.Parse("gid:0/A"), "/a", "Both", "Interval", 5000, JNode.Create(new { Up_FileMerge = 1 }), "ready", "/a");
            Thread.Sleep(20);
            meta.AddSync("B", "b", XUri.Parse("gid:0/B"), "/b", "Up", "Interval", 5000, JNode.NewObject(), "ready", "/b");
            Thread.Sleep(20);
            meta.AddSync("C", "c", XUri.Parse("gid:0/C"), "/c", "Up", "Interval", 5000, JNode.NewObject(), "ready", "/c");
            meta.UpdateSync("B", x => x.Status = "paused");
            Assert.NotNull(meta.DelSync("C"));
            Restart();
            Assert.False(Dm.Store.Disposed);
            var items = Dm.Store.Meta.ListSyncs().ToList();
            Assert.Equal(new[] { "B", "A" }, items.Select(x => x.FsId));
            Assert.Equal("paused", items[0].Status);
            Assert.Equal(1, (int)items[1].Cfg["up_filemerge"]);
            Assert.Equal("gid:0/A", Dm.Store.Meta.GetSync("A").Uri.ToString());
            Assert.Null(Dm.Store.Meta.GetSync("C"));
        }

        // The stores persist on the manager's worker thread, so a reload comes after a restart.
        void Restart()
        {
            Dm.Uninit();
            Dm = new DataManager();
            Dm.Init(7, Dir);
        }

        [Fact]
        public void SyncStoreReportsMismatchesAndIsCleaned()
        {
            var metaPath = Path.Combine(Dir, "s1");
            var uri = XUri.Parse("gid:0/S");
            var ss = Dm.CreateSyncStore(metaPath, 7, "F1", "/s", uri, "Both");
            Assert.True(ss.Stat.Succeed());
            ss.Ltr.CreateItem(ss.Ltr.GetRoot(), "x.txt", 0, 1, 2, "", 3);
            ss.Persist();
            ss.Close();
            Restart();

            ss = Dm.LoadSyncStore(metaPath, 7, "F1", "/s", uri, "Both");
            Assert.True(ss.Stat.Succeed());
            Assert.Equal(3, ss.Ltr.FindByPath("x.txt").Size);
            ss.Close();
            Assert.Equal("LERR_DATA_USER_ID_NOT_MATCHED", Reload(metaPath, 8, "F1", uri));
            Assert.Equal("LERR_DATA_URI_NOT_MATCHED", Reload(metaPath, 7, "F1", XUri.Parse("gid:0/T")));
            Assert.Equal("LERR_DATA_FSID_NOT_MATCHED", Reload(metaPath, 7, "F2", uri));

            ss = Dm.LoadSyncStore(metaPath, 7, "F1", "/s", uri, "Both");
            Dm.CleanSyncStore(metaPath, ss);
            Assert.False(File.Exists(Path.Combine(metaPath, "meta.dat")));
        }

        [Fact]
        public void FailedMoveKeepsTheItemDeletable()
        {
            var ss = Dm.CreateSyncStore(Path.Combine(Dir, "s2"), 7, "F1", "/s", XUri.Parse("gid:0/S"), "Both");
            var dir = ss.Ltr.CreateItem(ss.Ltr.GetRoot(), "d", FileTypes.Directory, 0, 0, "", 0);
            ss.Ltr.CreateItem(dir, "y.txt", 0, 1, 2, "", 3);
            var x = ss.Ltr.CreateItem(ss.Ltr.GetRoot(), "x.txt", 0, 1, 2, "", 3);
            Assert.False(ss.Ltr.MoveTo(x.Id, "d/y.txt"));
            Assert.Equal("x.txt", x.Name);
            Assert.Same(x, ss.Ltr.DeleteItem(x.Id));
            Assert.Null(ss.Ltr.FindByPath("x.txt"));
            ss.Close();
        }

        string Reload(string metaPath, long uid, string fsId, XUri uri)
        {
            var ss = Dm.LoadSyncStore(metaPath, uid, fsId, "/s", uri, "Both");
            ss.Close();
            return ss.Stat.Stat;
        }

        [Theory]
        [InlineData(StoreType.Xml)]
        [InlineData(StoreType.Memory)]
        public void CtrlStorePagesRecordsAndKeepsPartRanges(StoreType type)
        {
            StoreFactory.Instance.Type = type;
            var metaPath = Path.Combine(Dir, "c1");
            var uri = XUri.Parse("gid:0/S/f");
            var cs = Dm.CreateCtrlStore(metaPath, "/s");
            for (int i = 1; i <= 3; i++)
                cs.Records.AddRecord("f" + i, "Upload", uri, XResult.OK, i * 1000, i, i, XUri.Unknown);
            cs.Uploads.CreateItem("u1", "/s/f", uri, 5);
            cs.Uploads.AddPart("u1", 0, new byte[20], 64);
            var range = new XRange();
            range.Add(0, 16);
            cs.Uploads.UpdatePartRange("u1", 0, range);
            cs.Downloads.CreateItem("d1", "/s/g", uri, 5, 6, "stor", 64);
            cs.Downloads.AddPart("d1", 0, 1, "p0", 64, Enumerable.Empty<DownloadMeta.Node>());
            range.Add(32, 48);
            cs.Downloads.UpdatePartRange("d1", 0, range);
            cs.Persist();
            // The worker may still be persisting the last change; closing after the restart keeps
            // the memory store's document from being dropped mid-save.
            Restart();
            cs.Close();

            cs = Dm.LoadCtrlStore(metaPath, "/s");
            Assert.True(cs.Stat.Succeed());
            long total;
            Assert.Equal(new[] { "f3", "f2" }, cs.Records.ListAll(0, 2, out total).Select(x => x.Path));
            Assert.Equal(3, total);
            Assert.Equal(new[] { "f1" }, cs.Records.ListAll(1, 2, out total).Select(x => x.Path));
            Assert.Equal("0-16", cs.Uploads.GetPart("u1", 0).Range.ToString());
            Assert.Equal("0-16,32-48", cs.Downloads.GetPart("d1", 0).Range.ToString());
            Assert.Equal(6, cs.Downloads.GetItemById("d1").LMTime);
            cs.Close();
            Assert.Equal(type == StoreType.Xml, File.Exists(Path.Combine(metaPath, "ctrl.dat")));
        }

        [Fact]
        public void JdbStoreWritesAndReadsBack()
        {
            var uri = XUri.Create("gid", 0, "/D00");
            var db = new Jdb.JsonDatabase(Path.Combine(Dir, "jdb"));
            var ss = new Jdb.JdbSyncStore(Dm, db, "/s", Dir);
            ss.Create("F1", 7, uri);
            var a = ss.Ltr.CreateItem(ss.Ltr.GetRoot(), "A.txt", 0, 1, 2, "", 3);
            Assert.Equal("A.txt", ss.Ltr.GetItem(a.Id).Name);
            ss.Opq.AddItem("Both", "Upload", "A.txt", XResult.OK, uri, 1, 2, 3);
            ss.Close();

            ss = new Jdb.JdbSyncStore(Dm, db, "/s", Dir);
            ss.Open();
            Assert.Equal("F1", ss.Meta.Get().FsId);
            Assert.Equal(a.Id, ss.Ltr.FindByPath("a.txt").Id);
            var b = ss.Ltr.CreateItem(ss.Ltr.GetRoot(), "B.txt", 0, 1, 2, "", 3);
            Assert.NotEqual(a.Id, b.Id);
            // renames in place, the second only of case, then a move into a folder
            Assert.True(ss.Ltr.MoveTo(a.Id, "C.txt"));
            Assert.True(ss.Ltr.MoveTo(a.Id, "c.TXT"));
            Assert.Equal("c.TXT", ss.Ltr.FindByPath("c.txt").Name);
            ss.Ltr.CreateItem(ss.Ltr.GetRoot(), "D", 16, 1, 2, "", 0);
            Assert.True(ss.Ltr.MoveTo(b.Id, "D/B.txt"));
            Assert.Equal(b.Id, ss.Ltr.FindByPath("d/b.txt").Id);
            Assert.Null(ss.Ltr.FindByPath("b.txt"));
            var op = ss.Opq.GetItem("a.txt");
            Assert.Equal("Upload", op.Op);
            Assert.True(op.CreateTime > 0);
            Assert.Single(ss.Opq.ListAll(null));
            ss.Distroy();
        }
    }
}
