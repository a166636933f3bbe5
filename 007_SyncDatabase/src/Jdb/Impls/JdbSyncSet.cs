/*
 * Stores one sync configuration record under the key "cfg" in the "meta" data set. Create
 * overwrites it and Get returns null while it is absent. Update loads it, lets the predicate edit
 * it, and saves it only when the predicate returns true.
 */
using Nano.Json;
using Sync.Common;

namespace Sync.Database.Jdb.Impls
{
    internal class JdbSyncSet : JdbSet, ISyncSet, IDataSet
    {
        public JdbSyncSet(JdbSyncStore ss) : base(ss)
        {
            this.Name = "meta";
        }
        public SyncMeta Get()
        {
            var n = Get("cfg");
            return ToMeta(n);
        }

        public bool Update(System.Predicate<SyncMeta> update)
        {
            // Returns false without calling the predicate when no record exists yet.
            var node = Get("cfg");
            if (node.IsUndefined)
            {
                return false;
            }
            var meta = ToMeta(node);
            if (update != null && update(meta))
            {
                node = FromMeta(meta);
                Put("cfg", node);
                return true;
            }
            return false;
        }

        public SyncMeta Create(string fsId, string st, long uid, XUri uri)
        {
            // Overwrites any earlier record and returns the values as read back from the new node.
            var node = JNode.Create(new 
            {
                id = fsId,
                st = st,
                uri = uri.ToString(),
                uid = uid
            });
            Put("cfg", node);
            return ToMeta(node);
        }

        SyncMeta ToMeta(JNode n)
        {
            // An undefined node maps to null, and FromMeta maps null back to JNode.Undefined.
            if (n.IsUndefined)
            {
                return null;
            }
            return new SyncMeta()
            {
                FsId = (string)n["id"],
                ST = (string)n["st"],
                Uri = XUri.Parse((string)n["uri"], '/'),
                UserId = (long)n["uid"]
            };
        }

        JNode FromMeta(SyncMeta m)
        {
            if (null == m)
            {
                return JNode.Undefined;
            }
            return JNode.Create(new
            {
                id = m.FsId,
                st = m.ST,
                uri = m.Uri.ToString(),
                uid = m.UserId
            });
        }
    }
}
