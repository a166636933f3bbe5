/*
 * Keeps sync operations in an IOpqSet keyed by path, supplying the storage hooks of AbstructOpq.
 * SyncType and OpType are stored by their string names, and each stored item is turned back into
 * an OpInfo by OpMetaDb.ToItem, which also receives the set.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using Nano.Ext;
using Nano.Ext.Exts;
using Sync.Models;
using Sync.Common;
using Sync.Database;
using Nano.Ext.Logs;
using Nano.Ext.IO;
using Nano.Ext.Net;
using Nano.Ext.Security;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Nano.Xapi.Netdisk.Protocal;
using Nano.Ext.Xml;

namespace Sync.Engines.Impls
{
    class SyncOpq : AbstructOpq
    {
        public IOpqSet Set { get; private set; }

        public SyncOpq(SyncContext ctx, IOpqSet set)
        {
            Ctx = ctx;
            Set = set;
        }

        protected override OpInfo InternalCreate(SyncType st, OpType ot, string path, XResult stat, XUri uri, long lv = 0, long rv = 0, long size = 0, string stor = "")
        {
            var item = Set.AddItem(st.ToString(), ot.ToString(), path, stat, uri, lv, rv, size, stor);

            return item != null ? OpMetaDb.ToItem(item, Set) : null;
        }

        protected override OpInfo InteralGet(string path)
        {
            var item = Set.GetItem(path);

            return item != null ? OpMetaDb.ToItem(item, Set) : null;
        }

        /// <summary>
        /// Returns true whether or not an item existed at that path.
        /// </summary>
        protected override bool InternalRemove(string path)
        {
            Set.DelItem(path);

            return true;
        }

        protected override OpInfo InternalSetStat(string path, XResult stat)
        {
            OpInfo ret = null;

            // ret is assigned inside the lambda, so it stays null if UpdateItem does not run it.
            Set.UpdateItem(path, x =>
            {
                x.Stat = stat;
                ret = OpMetaDb.ToItem(x, Set);
                return true;
            });

            return ret;
        }

        public override IEnumerable<OpInfo> Select(Predicate<OpInfo> pre)
        {
            // The predicate sees an OpInfo converted just for filtering, and each match is
            // converted again for the result; a null predicate matches every item.
            foreach (var item in Set.ListAll(x => pre == null || pre(OpMetaDb.ToItem(x, Set))))
            {
                var info = OpMetaDb.ToItem(item, Set);

                yield return info;
            }
        }
    }
}
