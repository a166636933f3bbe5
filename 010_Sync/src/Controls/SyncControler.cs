/*
 * Per-schedule controller that owns the schedule's record store, its event, cache, backup and
 * filter helpers, and an optional folder monitor. Either Create (new store) or Init (existing
 * store) must run once before the event and record methods, since both fill Set, Etm, Chm, Bkm and
 * Filter through OnInit; Uninit closes the store so a later Create or Init can run. Start and Stop
 * only manage the monitor. Records pass through Filter, so many operations return a RecordInfo
 * that is never stored.
 */
using System;
using System.IO;
using System.Collections.Generic;

using Nano.Json;
using Nano.Extensive;
using Nano.Ext.Logs;

using Sync.Common;
using Sync.Database;
using Sync.Engines;
using Sync.Cores;
using Sync.Models;

namespace Sync.Controls
{
    public class SyncControler
    {
        public string Id { get { return Ctx.Id; } }
        public string Path { get { return Ctx.Path; } }
        public Sync.Common.XUri Uri { get { return Ctx.Uri; } }
        public Sync.Models.SyncType ST { get { return Ctx.ST; } }

        public SyncContext Ctx { get; }
        public Sync.Database.CtrlStore Store { get; internal set; }
        public Sync.Controls.FileMonitor Monitor { get; internal set; }
        public Sync.Controls.IBackupManager Bkm { get; internal set; }
        public Sync.Controls.ICacheManager Chm { get; internal set; }
        public Sync.Controls.IEventManager Etm { get; internal set; }
        public Sync.Database.IRecordSet Set { get; internal set; }
        public FilterManager Filter { get; internal set; }

        public bool IsInited = false;

        public SyncControler(SyncContext s)
        {
            this.Ctx = s;
        }

        #region Basic
        public void Create(SyncManager sm)
        {
            var stm = sm.Data;
            // IsInited is set only after OnInit returns, so a throw anywhere in this sequence
            // leaves it false.
            G.Verify(!IsInited, "LERR_SM_HAS_BEEN_INITED");
            var metaPath = Ctx.MakeMetaPath(sm, true);
            this.Store = stm.CreateCtrlStore(metaPath, Path);
            OnInit(sm);
            IsInited = true;
        }

        public void Destroy(SyncManager sm)
        {
            G.Verify(!IsInited, "LERR_SM_HAS_BEEN_INITED");
            if (Store != null) Store.Distroy();
        }

        public void Init(SyncManager sm)
        {
            var stm = sm.Data;
            G.Verify(!IsInited, "LERR_SM_HAS_BEEN_INITED");
            var metaPath = Ctx.MakeMetaPath(sm, false);
            this.Store = stm.LoadCtrlStore(metaPath, Path);
            // Loading must have succeeded before the helpers are built on top of the store.
            G.Verify(Store.Stat);
            OnInit(sm);
            IsInited = true;
        }

        /// <summary>
        /// A real-time schedule watches its folder while it runs.
        /// </summary>
        public void Start()
        {
            if (Ctx.IsMonitable)
            {
                // The monitor object is reused across Start calls; FileMonitor.Start itself
                // replaces its watcher.
                Monitor = Monitor ?? new FileMonitor(this);
                Monitor.Start(Path);
            }
        }

        public void Stop()
        {
            if (Monitor != null) Monitor.Stop();
        }

        private void OnInit(SyncManager sm)
        {
            // The record methods read Set, so it is taken from the store on every Create or Init.
            this.Set = Store.Records;
            this.Etm = SyncFactory.CreageEVM(sm, this);
            this.Chm = SyncFactory.CreageCHM(sm, this);
            this.Bkm = SyncFactory.CreageBKM(sm, this);
            this.Filter = new FilterManager(sm);
        }

        public void Uninit(SyncManager sm)
        {
            // Closing only while initialized makes a second Uninit a no-op.
            if (IsInited)
            {
                if (Store != null) Store.Close();
                IsInited = false;
            }
        }
        #endregion

        #region cache_backup
        public string MakeCacheDirectory()
        {
            return Ctx.MakeCacheDirectory(true);
        }

        public string GetFullPath(string syncPath)
        {
            return Ctx.GetFullPath(syncPath);
        }

        public string GetBackupDirectory()
        {
            return Ctx.GetBackupDirectory(true);
        }
        #endregion

        #region Event
        public bool PostEvent(OpInfo it)
        {
            // Unlike the overload below, this one also writes a record for the operation and
            // expects Etm to exist already.
            var ev = Etm.Create(it);
            this.CreateRecord(it.Op, it.Path, it.Uri, it.Stat);
            Ctx.SendMessage(new Message("ss.Notify", ev));
            return true;
        }

        public bool PostEvent(EventType t, string path, XResult stat, JNode data)
        {
            var uri = Ctx.SyncPathToUri(path);
            // Before Create or Init there is no event manager, and false is returned without
            // posting anything.
            if (Etm != null)
            {
                var ev = Etm.Create(t, Ctx.Id, path, uri, stat, data);
                Ctx.PostMessage(new Message("ss.Notify", ev));
                return true;
            }
            return false;
        }

        public void RemoveEvent(string id)
        {
            Etm.RemoveById(id);
        }

        public void CheckEvent(OpInfo it)
        {
            // Check decides whether the operation settles the event named by its ExtId; only then
            // is that event removed.
            if (Etm.Check(it)) RemoveEvent(it.ExtId);
        }
        #endregion

        #region Record
        public RecordInfo CreateRecord(OpType op, string path, XUri uri, XResult stat, long lv = 0, long rv = 0, XUri dstUri = default(XUri))
        {
            // Any old record for the path is removed first, even when the new one won't be stored,
            // so a successful upload clears an earlier failure record for that path.
            Set.RemoveRecord(path);
            if (!Filter.FilterRecord(op, stat))
            {
                // Not stored: the caller still gets the details, stamped with the current UTC
                // time.
                return new RecordInfo()
                {
                    Path = path,
                    Uri = uri,
                    DestUri = dstUri,
                    LV = lv,
                    RV = rv,
                    Op = op.ToString(),
                    Time = XTime.UtcNow,
                    Stat = stat
                };
            }
            var ri = Set.AddRecord(path, op.ToString(), uri, stat, XTime.UtcNow, lv, rv, dstUri);

            // The stored row supplies the returned values, except DestUri, which comes from the
            // argument.
            return new RecordInfo()
            {
                Path = ri.Path,
                Uri = ri.Uri,
                DestUri = dstUri,
                LV = ri.LV,
                RV = ri.RV,
                Op = ri.Type,
                Time = ri.Time,
                Stat = ri.Stat
            };
        }

        public bool DeleteRecord(string path)
        {
            return Set.RemoveRecord(path);
        }

        public RecordInfo GetRecord(string path)
        {
            var mi = Set.GetRecord(path);
            // Stored versions are not returned; LV and RV are always 0 here, as in ListRecords.
            return new RecordInfo()
            {
                Path = mi.Path,
                Uri = mi.Uri,
                LV = 0,
                RV = 0,
                Op = mi.Type,
                Time = mi.Time,
                Stat = mi.Stat
            };
        }

        public List<RecordInfo> ListRecords(long pIndex, long pSize, out long total)
        {
            var rt = new List<RecordInfo>();
            // pIndex and pSize select a page of the set, and total receives the full count from
            // the set.
            var mits = Set.ListAll(pIndex, pSize, out total);
            foreach (var mi in mits)
            {
                var ri = new RecordInfo()
                {
                    Path = mi.Path,
                    Uri = mi.Uri,
                    LV = 0,
                    RV = 0,
                    Op = mi.Type,
                    Time = mi.Time,
                    Stat = mi.Stat
                };
                rt.Add(ri);
            }

            return rt;
        }
        #endregion
    }
}
