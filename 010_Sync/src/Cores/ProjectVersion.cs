/*
 * Holds the sync manager, the factory that builds its per-schedule parts, and the settings it is
 * started with. SyncManager needs Init with settings, then Start, which brings up transports,
 * opens the data store for the user under the base path, and rebuilds the in-memory schedule table
 * from stored metadata; Stop undoes this with the schedules first. Schedules are keyed by an id
 * hashed from host, user and full local path, and a new one must not overlap any stored schedule
 * locally or remotely. SyncFactory picks in-memory implementations whenever the store factory is
 * in memory mode, and the regular ones otherwise.
 */
using System.Collections.Generic;
using System.Linq;

namespace Sync.Cores
{
    public class SyncFactory
    {
        public static SyncFactory Instance { get; }

        static SyncFactory()
        {
            Instance = new SyncFactory();
        }

        public static Sync.Engines.ILtr CreateLTR(Sync.Engines.SyncContext ctx, Sync.Engines.SyncEngine engine)
        {
            // Wraps the local-tree table already held by the context's engine store.
            var ins = new Sync.Engines.Impls.SyncLtr(ctx, ctx.Engine.Store.Ltr);
            return ins;
        }

        public static Sync.Engines.IRfs CreateRFS(Sync.Engines.SyncContext ctx, Sync.Engines.SyncEngine engine)
        {
            var agent = Nano.Xapi.Netdisk.CalviNor.Agent;
            // In memory mode each call gets a fresh in-memory tree whose only starting node is a
            // parentless "Root".
            if (Sync.Database.StoreFactory.Instance.Type == Sync.Database.StoreType.Memory)
            {
                var ins = new Sync.Impls.MRfs(ctx);
                ins.Root = new Sync.Impls.MRFI() { Name = "Root", Parent = null };
                return ins;
            }

            return new Sync.Engines.Impls.SyncRfs(ctx, agent);
        }

        public static Sync.Engines.ILfs CreateLFS(Sync.Engines.SyncContext ctx, Sync.Engines.SyncEngine engine)
        {
            if (Sync.Database.StoreFactory.Instance.Type == Sync.Database.StoreType.Memory)
            {
                var ins = new Sync.Impls.MLfs(ctx);
                ins.Root = new Sync.Impls.MLFI() { Name = "Root", Parent = null };
                return ins;
            }

            return new Sync.Engines.Impls.SyncLfs(ctx);
        }

        public static Sync.Engines.IOpq CreateOPQ(Sync.Engines.SyncContext ctx, Sync.Engines.SyncEngine engine)
        {
            var ins = new Sync.Engines.Impls.SyncOpq(ctx, ctx.Engine.Store.Opq);
            return ins;
        }

        public static Sync.Controls.IBackupManager CreageBKM(SyncManager sm, Sync.Controls.SyncControler ctrl)
        {
            if (Sync.Database.StoreFactory.Instance.Type == Sync.Database.StoreType.Memory)
            {
                var ins = new Sync.Impls.MBackupManager(ctrl);
                return ins;
            }

            return new Sync.Controls.Impls.BackupManager(ctrl);
        }

        public static Sync.Controls.ICacheManager CreageCHM(SyncManager sm, Sync.Controls.SyncControler ctrl)
        {
            if (Sync.Database.StoreFactory.Instance.Type == Sync.Database.StoreType.Memory)
            {
                var ins = new Sync.Impls.MCacheManager(ctrl);
                return ins;
            }

            return new Sync.Controls.Impls.CacheManager(ctrl);
        }

        public static Sync.Controls.IEventManager CreageEVM(SyncManager sm, Sync.Controls.SyncControler ctrl)
        {
            // The same EventManager type is used in both modes; only its handler differs, with the
            // manager-wide Handler used outside memory mode.
            var mEm = new Sync.Controls.Impls.EventManager(sm);
            if (Sync.Database.StoreFactory.Instance.Type == Sync.Database.StoreType.Memory)
            {
                mEm.Init(ctrl, new Sync.Impls.MEventHandler());
            }
            else
            {
                mEm.Init(ctrl, sm.Handler);
            }
            return mEm;
        }

        public static Sync.Transport.IUploadManager CreateUPM(SyncManager sm, SyncTransfer trans)
        {
            // Upload and download managers share the manager's TransportManager and are each bound
            // to one transfer by Init.
            var mUm = new Sync.Transport.UploadManager(sm.Transports);
            mUm.Init(trans);
            return mUm;
        }

        public static Sync.Transport.IDownloadManager CreateDLM(SyncManager sm, SyncTransfer trans)
        {
            var mDm = new Sync.Transport.DownloadManager(sm.Transports);
            mDm.Init(trans);
            return mDm;
        }
    }

    public class SyncManager
    {
        public SyncSettings Settings { get; protected set; }
        public Sync.Database.DataManager Data { get; private set; }
        public Sync.Controls.IEventHandler Handler { get; set; }
        public Sync.Transport.TransportManager Transports { get; private set; }
        public Dictionary<string, SyncSchedule2> Schedules { get; private set; }
        public string BasePath { get; protected set; }

        public SyncManager()
        {
            this.Schedules = new Dictionary<string, SyncSchedule2>();
            this.Transports = new Sync.Transport.TransportManager(this);
            this.Data = new Sync.Database.DataManager();
        }

        public void Init(SyncSettings settings)
        {
            // Init may run only once: a second call, or null settings, fails the assertion.
            Sync.Common.G.Assert(settings != null && this.Settings == null);
            this.Settings = settings;
            this.BasePath = settings.Path;
        }

        public void Start()
        {
            this.Transports.Init();
            // Data must be opened before InitSchedules, which reads schedule metadata from
            // Data.Store.
            this.Data.Init(Settings.User.Id, BasePath);
            InitSchedules();
        }

        public void Stop()
        {
            // Schedules are released before transports and data go down, the reverse of Start.
            UninitSchedules();
            this.Transports.Uninit();
            this.Data.Uninit();
        }

        public void Uninit()
        {
            this.Stop();
        }

        #region Schedule operations 2
        public static string GenSyncId(long userId, string path, string host)
        {
            // Example: host "h", user 7 and path "/a" give the string "H:h-U:7-P:/a", which is
            // then hashed into the id.
            var str = string.Format("H:{0}-U:{1}-P:{2}", host, userId, path);
            return Sync.Common.XCrypt.ToUrlBase64Sha1(str);
        }

        public SyncSchedule2 GetSchedule(string syncId, bool verify = true)
        {
            SyncSchedule2 ss = null;
            var hr = Schedules.TryGetValue(syncId, out ss);
            // The non-short-circuit | passes when verification is off or the id was found; with
            // verify false an unknown id returns null.
            Sync.Common.G.Verify(!verify | hr, "LERR_ENGINE_NOT_FOUND");
            return ss;
        }

        public SyncSchedule2 TestSchedule(string syncId)
        {
            var meta = this.Data.Store.Meta;
            var item = meta.GetSync(syncId);
            // The tested schedule is built from stored metadata but never added to Schedules.
            var ss = new SyncSchedule2(this, meta, item);
            ss.Test();
            return ss;
        }

        public IEnumerable<SyncSchedule2> ListSchedules()
        {
            // Sorting a copy leaves the dictionary untouched and puts the newest CTime first; this
            // body runs only once enumeration starts.
            var ls = Schedules.Values.ToList();
            ls.Sort((x, y) => x.CTime > y.CTime ? -1 : 1);
            foreach (var st in ls)
            {
                yield return st;
            }
        }

        public SyncSchedule2 CreateSchedule(string path, string name, Sync.Common.XUri uri, Sync.Models.SyncType st, ScheduleType sst, long ssv, string displayPath)
        {
            SyncSchedule2 ss;
            var userId = this.Settings.User.Id;
            var host = Settings.Server.Host;

            // Normalizing to a full path first makes different spellings of one folder produce the
            // same id.
            var spath = Sync.Common.XPath.GetFullPath(path);
            var syncId = GenSyncId(userId, spath, host);

            var hr = Schedules.TryGetValue(syncId, out ss);
            // This catches a repeated id in the table; VerifySchedule below checks the stored
            // metadata for overlaps.
            Sync.Common.G.Verify(!hr, "LERR_ENGINE_EXISTES");
            var meta = this.Data.Store.Meta;
            var conf = DefaultConfig();

            VerifySchedule(meta, uri, spath, st);

            var status = Sync.Cores.ScheduleStatus.Normal.ToString();
            // The schedule is written to metadata with Normal status and the default config as
            // JSON before it enters the in-memory table.
            var mi = meta.AddSync(syncId, name, uri, spath, st.ToString(), sst.ToString(), ssv, Sync.Database.MainMetaDb.ToJson(conf), status, displayPath);
            ss = new SyncSchedule2(this, meta, mi);
            Schedules.Add(syncId, ss);
            return ss;
        }

        public void RemoveSchedule(SyncSchedule2 ss)
        {
            // A running schedule can't be removed; metadata is deleted first, then the table
            // entry.
            Sync.Common.G.Verify(!ss.Enabled, "LERR_ENGINE_RUNNING");
            var meta = this.Data.Store.Meta;
            meta.DelSync(ss.Id);
            Schedules.Remove(ss.Id);
        }

        public void CreateSync(SyncSchedule2 ss)
        {
            ss.Create();
        }

        public void CleanSync(SyncSchedule2 ss)
        {
            ss.Destroy(true);
        }

        public SyncConfig DefaultConfig()
        {
            // Only the listed flags are set to 1; every other config field keeps its default.
            var conf = new SyncConfig()
            {
                Up_DirectoryDelete = 1,
                Up_FileMerge = 1,
                Up_FileDelete = 1,
                Up_FileDeleteConflict = 1,
                Up_DirectoryDeleteConflict = 1,

                Down_FileMerge = 1,
                Down_FileDeleteConflict = 1,

                Both_FileMerge = 1,
                Both_FileDeleteConflict = 1,
                Both_DirectoryDeleteConflict = 1,
                Both_FileDelete = 1,
                Both_DirectoryDelete = 1,
            };
            return conf;
        }

        public void InitSchedules()
        {
            // Clearing first lets Start run again after Stop without Dictionary.Add throwing on
            // ids already present.
            Schedules.Clear();
            var meta = this.Data.Store.Meta;
            var syncs = meta.ListSyncs();
            foreach (var it in syncs)
            {
                var ss = new SyncSchedule2(this, meta, it);
                ss.Init();
                this.Schedules.Add(ss.Id, ss);
            }
        }

        public void TestSchedules()
        {
            // Same rebuild as InitSchedules, except each schedule runs Test instead of Init.
            Schedules.Clear();
            var meta = this.Data.Store.Meta;
            var syncs = meta.ListSyncs();
            foreach (var it in syncs)
            {
                var ss = new SyncSchedule2(this, meta, it);
                ss.Test();
                this.Schedules.Add(ss.Id, ss);
            }
        }

        internal void UninitSchedules()
        {
            // Schedules stay in the table after Uninit; the next InitSchedules or TestSchedules
            // clears them.
            foreach (var item in this.Schedules)
            {
                item.Value.Uninit();
            }
        }

        private void VerifySchedule(Sync.Database.IMainSet meta, Sync.Common.XUri uri, string path, Sync.Models.SyncType st)
        {
            // Example: with an existing schedule on "/data/a", a new one on "/data/a", "/data/a/b"
            // or "/data" is rejected; the same three checks apply to the remote URIs.
            var its = meta.ListSyncs();
            foreach (var it in its)
            {
                var siUri = it.Uri;
                var siPath = it.Path;
                Sync.Common.G.Verify(!siUri.IsSame(uri), "LERR_DATA_ENGINE_URI_EXISTS");
                Sync.Common.G.Verify(!siUri.IsParentOf(uri), "LERR_DATA_ENGINE_URI_HAS_PARENT");
                Sync.Common.G.Verify(!siUri.IsChildOf(uri), "LERR_DATA_ENGINE_URI_HAS_CHILD");
                Sync.Common.G.Verify(!Sync.Common.XPath.IsSame(siPath, path), "LERR_DATA_ENGINE_PATH_EXISTS");
                Sync.Common.G.Verify(!Sync.Common.XPath.IsParentOf(siPath, path), "LERR_DATA_ENGINE_PATH_HAS_PARENT");
                Sync.Common.G.Verify(!Sync.Common.XPath.IsParentOf(path, siPath), "LERR_DATA_ENGINE_PATH_HAS_CHILD");
            }
        }
        #endregion
    }

    public class SyncSettings
    {
        public string Path;
        public UserInfo User;
        public DataType LfsType;
        public DataType RfsType;
        public Nano.Xapi.Netdisk.ServerConfig Server;

        public bool FromJson(Nano.Json.JNode node)
        {
            this.Path = (string)node["path"];
            var snode = node["server"];
            this.Server = new Nano.Xapi.Netdisk.ServerConfig();
            this.Server.Host = (string)snode["host"];
            // The port is read as an integer and cast to uint.
            this.Server.Port = (uint)snode["port"].IntValue;
            this.Server.Protocal = (string)snode["protocol"];
            this.Server.Headers = new Dictionary<string, string>();
            foreach (var item in snode["headers"].Fields)
            {
                // Header names must be unique, since Dictionary.Add throws on a repeated key.
                this.Server.Headers.Add(item.Name, (string)item.Value);
            }

            var unode = node["user"];
            this.User = new UserInfo();
            this.User.Id = (long)unode["id"];
            this.User.Name = (string)unode["name"];
            this.User.NickName = (string)unode["nickname"];
            this.User.Token = (string)unode["token"];

            var newPathNode = node["isAllPath"];
            // isAllPath counts only when it is a JSON boolean; otherwise NewPath becomes false,
            // overriding its field default of true.
            this.NewPath = newPathNode.IsBoolean ? newPathNode.BoolValue : false;

            // The file-system types and OpAppendEnable are fixed here rather than read from JSON,
            // and the method returns true whenever it gets this far.
            this.LfsType = DataType.Normal;
            this.RfsType = DataType.Normal;
            this.OpAppendEnable = true;
            return true;
        }

        public bool NewPath = true;
        public bool OpAppendEnable = true;
    }

    public class UserInfo
    {
        public long Id;
        public string Name;
        public string Token;
        public string Password;
        public string NickName;
    }
}
