/*
 * Holds the main metadata: a single MainMeta context and a concurrent map of per-sync entries
 * keyed by file-set id. Create sets the context once; AddSync, DelSync, UpdateSchedule and
 * UpdateSync change the map or an entry and then call Flush. ListSyncs returns a snapshot ordered
 * newest first by creation time.
 */
using Nano.Json;
using Sync.Common;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace Sync.Database.Xml.Impls
{
    /// <summary>
    /// 全局变量
    /// </summary>
    internal class MMainSet : DataSet, IMainSet
    {

        /// <summary>
        /// Null until Create runs; Create refuses a second call while it is set.
        /// </summary>
        internal MainMeta Ctx;

        internal ConcurrentDictionary<string, MainMeta.Item> Items { get; private set; }

        public MMainSet(MainStore store)
              : base(store)
        {
            this.Items = new ConcurrentDictionary<string, MainMeta.Item>();
        }


        public MainMeta Get()
        {
            return Ctx;
        }

        public MainMeta Create(object data)
        {
            var ctx = Get();
            G.Verify(ctx == null, "ERROR_INTERNAL_ERROR", "Sync Context allready created");


            ctx = new MainMeta();

            // Copies matching values from data onto the new context; data can be any object.
            XReflex.SetupValue(ctx, data, true);

            this.Ctx = ctx;

            return ctx;
        }
        // xms item

        public MainMeta.Item GetSync(string fsid)
        {
            MainMeta.Item xms;
            if (this.Items.TryGetValue(fsid, out xms))
                return xms;
            else
                return null;
        }
        // xms add
        public MainMeta.Item AddSync(string fsId, string name, XUri uri, string path, string st, string sst, long ssv, JNode cfg, string status, string fullPath)
        {
            // Both the relative path and a known URI are required before an entry is built.
            G.Verify(path != null && uri != XUri.Unknown, "ERROR_INTERNAL_ERROR", "AddSync Failed: path or uri is not setted");


            MainMeta.Item xms = new MainMeta.Item();

            xms.Uri = uri;
            xms.Stat = XResult.OK;
            xms.Path = path;

            xms.ST = st;
            xms.SST = sst;
            xms.SSV = ssv;
            // A new entry starts with status OK, SSM at 0 and its creation time set to the current
            // UTC time.
            xms.SSM = 0;

            xms.CTime = XTime.UtcNow;

            xms.FsId = fsId;
            xms.Cfg = cfg;
            xms.Status = status;

            xms.Name = name;
            xms.FullPath = fullPath;

            // TryAdd never overwrites, so a repeated fsId leaves the existing entry in place and
            // the verify below rejects the call before Flush.
            var br = this.Items.TryAdd(xms.FsId, xms);
            G.Verify(br, "ERROR_INTERNAL_ERROR", "AddSync Failed: fsid conflict ");

            this.Flush();

            return xms;
        }
        public MainMeta.Item DelSync(string fsid)
        {
            MainMeta.Item br;
            // Returns null when fsid is absent; Flush still runs in that case.
            var ar = this.Items.TryRemove(fsid, out br);

            this.Flush();

            return br;
        }

        public bool UpdateSchedule(string fsId, Predicate<MainMeta.Item> action)
        {
            MainMeta.Item xms = this.GetSync(fsId);

            G.Verify(xms != null, "ERROR_INTERNAL_ERROR");

            // The action edits the stored entry in place; its return value is ignored, and the
            // method returns true once the action has run.
            action(xms);

            this.Flush();

            return true;
        }

        public void UpdateSync(string fsId, Action<MainMeta.Item> action)
        {
            MainMeta.Item xms = this.GetSync(fsId);

            G.Verify(xms != null, "ERROR_INTERNAL_ERROR", "Sync Not Found");

            // Changes made by the action are persisted by the Flush that follows.
            action(xms);

            this.Flush();
        }
        public IEnumerable<MainMeta.Item> ListSyncs()
        {
            // Copies the values first, so changes to Items after enumeration starts do not affect
            // the result.
            var ls = this.Items.Values.ToList();
            // Descending by CTime: entries created at times 5 and 9 come out as 9, then 5; equal
            // times keep no set order.
            ls.Sort((x, y) => x.CTime > y.CTime ? -1 : (x.CTime < y.CTime ? 1 : 0));
            foreach (var v in ls)
            {
                yield return v;
            }
        }
    }
}
