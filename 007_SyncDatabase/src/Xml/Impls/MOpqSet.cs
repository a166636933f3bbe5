/*
 * Holds pending operations in memory, one per path, keyed by the lowercased path so paths
 * differing only in case share a slot. AddItem fills in creation time, an empty ExtId and a zero
 * Times count, and every add, delete or accepted update is followed by a SyncPersistCommand for
 * Store.
 */
using Sync.Common;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Sync.Database.Xml.Impls
{
    class MOpqSet : DataSet, IOpqSet
    {
        public ConcurrentDictionary<string, OpMeta.Item> Ops { get; }

        public MOpqSet(SyncStore store) : base(store)
        {
            Ops = new ConcurrentDictionary<string, OpMeta.Item>();
        }

        public OpMeta.Item AddItem(string syncType, string op, string path, XResult stat, XUri uri, long lv = 0, long rv = 0,
            long size = 0, string stor = "")
        {
            var item = new OpMeta.Item
            {
                Op = op,
                ST = syncType,
                Path = path,
                Stat = stat,
                Uri = uri,
                LV = lv,
                RV = rv,
                Size = size,
                Stor = stor,
                CreateTime = XTime.Timestamp,
                ExtId = "",
                Times = 0
            };

            var key = path.ToLowerInvariant();
            var b = Ops.TryAdd(key, item);
            // A second op for a path already queued, in any letter case, fails this check.
            G.Verify(b, "LERR_OPQ_ITEM_EXISTS");
            Execute(new Cmds.SyncPersistCommand(Store));
            return item;
        }

        public OpMeta.Item DelItem(string path)
        {
            OpMeta.Item item;
            var key = path.ToLowerInvariant();
            if (Ops.TryRemove(key, out item))
            {
                Execute(new Cmds.SyncPersistCommand(Store));
                return item;
            }
            return null;
        }

        public bool UpdateItem(string path, Predicate<OpMeta.Item> update)
        {
            var it = GetItem(path);
            // A missing path returns false without calling the predicate.
            if (it == null)
            {
                return false;
            }
            if (update(it))
            {
                Execute(new Cmds.SyncPersistCommand(Store));
                return true;
            }
            return false;
        }

        public OpMeta.Item GetItem(string path)
        {
            OpMeta.Item item;
            var key = path.ToLowerInvariant();
            if (Ops.TryGetValue(key, out item))
                return item;
            return null;
        }

        public IEnumerable<OpMeta.Item> ListAll(Predicate<OpMeta.Item> pre)
        {
            foreach (var x in Ops)
            {
                // A null predicate lists every op; the listing is lazy and reads Ops while it is
                // enumerated.
                if (pre == null || pre(x.Value))
                    yield return x.Value;
            }
        }
    }
}
