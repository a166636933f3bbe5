/*
 * Keeps a queue of pending sync operations in the "opq" data set, with one JSON record per path.
 * The record key is the lowercased path, so two paths that differ only in case share one entry,
 * while the stored Path keeps its original case. Reads convert records to OpMeta.Item and writes
 * convert them back, with the status split into "stat" and "msg" fields.
 */
using Nano.Json;
using LevelDB;
using Sync.Common;

namespace Sync.Database.Jdb.Impls
{
    internal class JdbOpqSet : JdbSet, IOpqSet, IDataSet
    {
        public JdbOpqSet(JdbSyncStore ss) : base(ss)
        {
            this.Name = "opq";
        }

        public OpMeta.Item AddItem(string syncType, string op, string path, XResult stat, XUri uri, long lv = 0L, long rv = 0L, long size = 0L, string stor = "")
        {
            // Stamps the current XTime timestamp as the creation time, with Times set to 0 and no
            // ext id. Put is called directly, with no lookup first.
            var now = XTime.Timestamp;
            var key = path.ToLowerInvariant();
            var item = InternalCreate(syncType, op, path, stat, uri, lv, rv, size, stor, now);
            Put(key, item);
            return ToItem(item);
        }

        /// <summary>
        /// Returns the removed item, or null if nothing was stored under that path.
        /// </summary>
        public OpMeta.Item DelItem(string path)
        {
            JNode item;
            var key = path.ToLowerInvariant();
            if (TryGet(key, out item))
            {
                Delete(key);
                return ToItem(item);
            }
            else
            {
                return null;
            }
        }


        /// <summary>
        /// The predicate edits a copy and returns true to have it written back. Otherwise nothing
        /// is saved.
        /// </summary>
        public bool UpdateItem(string path, System.Predicate<OpMeta.Item> update)
        {
            JNode item;
            var key = path.ToLowerInvariant();
            if (!TryGet(key, out item))
            {
                return false;
            }
            var io = ToItem(item);
            if (null != update && update(io))
            {
                Put(key, FromItem(io));
                return true;
            }
            return false;
        }

        public OpMeta.Item GetItem(string path)
        {
            JNode item;
            var key = path.ToLowerInvariant();
            if (TryGet(key, out item))
            {
                return ToItem(item);
            }
            return null;
        }

        /// <summary>
        /// Walks the set's iterator from first to last and yields each value as an item. Nothing is
        /// read until enumeration starts.
        /// </summary>
        public System.Collections.Generic.IEnumerable<OpMeta.Item> ListAll(System.Predicate<OpMeta.Item> pre)
        {
            var i = NewIterator();
            for (i.SeekToFirst(); i.Valid(); i.Next())
            {
                var v = i.Value();
                var k = i.Key();
                var it = ToItem(v);
                yield return it;
            }
        }

        /// <summary>
        /// Uri is parsed with '/' as the separator, and Stat is rebuilt from the separate "stat"
        /// and "msg" fields.
        /// </summary>
        OpMeta.Item ToItem(JNode n)
        {
            return new OpMeta.Item()
            {
                ST = (string)n["st"],
                Op = (string)n["op"],
                Path = (string)n["path"],
                Uri = XUri.Parse((string)n["uri"], '/'),
                Stat = new XResult((string)n["stat"], (string)n["msg"]),
                CreateTime = (long)n["ct"],
                LV = (long)n["lv"],
                RV = (long)n["rv"],
                Stor = (string)n["stor"],
                Size = (long)n["size"],
                ExtId = (string)n["ext"],
                Times = (int)n["times"]
            };
        }

        JNode FromItem(OpMeta.Item it)
        {
            return JNode.Create(new { ST = it.ST, Op = it.Op, Path = it.Path, Uri = it.Uri.ToString(), Stat = it.Stat.Stat, Msg = it.Stat.Message, ct = it.CreateTime, LV = it.LV, RV = it.RV, Stor = it.Stor, Size = it.Size, ext = it.ExtId, Times = it.Times });
        }

        JNode InternalCreate(string syncType, string op, string path, XResult stat, XUri uri, long lv = 0L, long rv = 0L, long size = 0L, string stor = "", long ctime = 0L)
        {
            return JNode.Create(new { ST = syncType, Op = op, Path = path, Uri = uri.ToString(), Stat = stat.Stat, Msg = stat.Message, ct = ctime, LV = lv, RV = rv, Stor = stor, Size = size, ext = (string)null, Times = 0 });
        }
    }
}
