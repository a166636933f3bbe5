/*
 * Keeps result records in memory keyed by lowercased path and executes a RecordPersistCommand for
 * Store after each change. ListAll takes a snapshot, orders it newest first and returns one page
 * of it; CleanRecordBeforeTime drops every record older than a given time.
 */
using Sync.Common;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace Sync.Database.Xml.Impls
{
    class MRecordSet : DataSet, IRecordSet
    {
        public class MRecordItem : RecodMeta.Item
        {
        }

        public ConcurrentDictionary<string, MRecordItem> Items { get; }
        
        public MRecordSet(CtrlStore store) : base(store)
        {
            Items = new ConcurrentDictionary<string, MRecordItem>();
        }

        public RecodMeta.Item AddRecord(string path, string op, XUri uri, XResult stat, long time, long lv, long rv, XUri dstUri)
        {
            var key = path.ToLowerInvariant();
            var it = new MRecordItem
            {
                Path = path,
                Type = op,
                Stat = stat,
                Time = time,
                Uri = uri,
                LV = lv,
                RV = rv,
                DestUri = dstUri       
            };

            G.Verify(Items.TryAdd(key, it), "ERROR_INTERNAL_ERROR", "Record Exists.");
            Execute(new Cmds.RecordPersistCommand(Store));
            return it;
        }

        public RecodMeta.Item GetRecord(string path)
        {
            MRecordItem ret = null;
            var key = path.ToLowerInvariant();
            if (Items.TryGetValue(key, out ret))
                return ret;
            return null;
        }

        public IEnumerable<RecodMeta.Item> ListAll(long pIndex, long pSize, out long total)
        {
            // pIndex counts from zero: pIndex 2 with pSize 10 gives first 20 and end 30, so the 20
            // newest are skipped and the next 10 are returned.
            var first = pIndex * pSize;
            var end = first + pSize;
            long order = 0;

            var lst1 = Items.Values.ToList();
            // Sorts by Time descending, so the newest record comes first.
            lst1.Sort((x,y)=> y.Time.CompareTo(x.Time));

            // total is the whole record count, not the page size.
            total = Items.Count;
            var lst = new List<RecodMeta.Item>();
            foreach (var x in lst1)
            {
                if (order < first)
                {
                    order++;
                    continue;
                }
                // A pSize of 0 makes end 0, and the loop then returns everything from first to the
                // end.
                if (end > 0 && order >= end)
                {
                    break;
                }
                order++;
                lst.Add(x);                
            }

            return lst;
        }

        public bool RemoveRecord(string path)
        {
            MRecordItem ret = null;
            var key = path.ToLowerInvariant();

            if (Items.TryRemove(key, out ret))
            {
                Execute(new Cmds.RecordPersistCommand(Store));
                return true;
            }
            return false;
        }

        public long CleanRecordBeforeTime(long time)
        {
            long cnt = 0;
            // Keys are gathered first and removed in a second pass; a record whose Time equals the
            // limit is kept.
            var lst = new List<string>();
            foreach (var x in Items)
            {
                var rec = x.Value as RecodMeta.Item;
                if (rec.Time < time)
                    lst.Add(x.Key);
            }
            foreach (var x in lst)
            {
                MRecordItem ret;
                if (Items.TryRemove(x, out ret))
                    cnt++;
            }

            // Executed even when nothing was removed.
            Execute(new Cmds.RecordPersistCommand(Store));
            return cnt;
        }
    }
}
