/*
 * Keeps a tree of named nodes in the "ltr" data set, with one JSON record per node keyed by a
 * numeric id, and reads node 0 as the root. Each record stores its parent id and an items object
 * that maps a lowercased child name to the child's id. Lookups by name therefore ignore case, and
 * a path is resolved by walking these maps from the root. New ids come from a counter that is
 * written back under "ltr.Seed" on each creation. The methods that change a parent and a child
 * take one shared lock and save each changed record before they return.
 */
using Nano.Json;
using LevelDB;
using Sync.Common;

namespace Sync.Database.Jdb.Impls
{
    internal class JdbLtrSet : JdbSet, ILtrSet, IDataSet
    {
        /// <summary>
        /// Next id to hand out. It is read from the store at construction and saved again after
        /// every increment, so a reopened set continues from the saved value.
        /// </summary>
        public long Seed;
        /// <summary>
        /// Guards Seed and the linked parent and child updates. C# locks are reentrant, so MoveTo
        /// can call FindByPath, which takes this lock again, without blocking.
        /// </summary>
        private object m_seedMetux;
        private JdbSyncStore Store;
        public JdbLtrSet(JdbSyncStore ss) : base(ss)
        {
            Store = ss;
            this.Name = "ltr";            
            // The store must already hold a value under "ltr.Seed" that casts to long.
            Seed = (long)ss.Get("ltr.Seed");
            m_seedMetux = new object();
        }
        public LtrMeta.Item FindByPath(string path)
        {
            lock (m_seedMetux)
            {
                // XTree.GetNode is given the root and a step function. Each step looks the segment
                // up in the current node's items and loads that child, or yields null when the
                // name is absent.
                return XTree.GetNode<LtrMeta.Item>(GetRoot(), path,
                    (LtrMeta.Item p, string n) =>
                    {
                        MJDBLTRI item = (LtrMeta.Item)p as MJDBLTRI;
                        long id;
                        if (item.TryGet(n, out id))
                        {
                            return InternalGet(id);
                        }
                        else
                        {
                            return null;
                        }
                    });
            }
        }

        public LtrMeta.Item CreateItem(long pid, string name, int attr, long lv, long rv, string stor, long size, long rcv = 0)
        {
            lock (m_seedMetux)
            {
                // Post-increment: with Seed at 5 the new node gets id 5 and 6 is saved, before the
                // node itself is written.
                long id = Seed++;
                var pMeta = InternalGet(pid);
                Store.Put("ltr.Seed", Seed);
                var item = InternalCreate(pid, id, name, attr, lv, rv, stor, size);
                // The parent's map is keyed by the lowercased name, so "Doc" and "doc" land on the
                // same entry.
                pMeta.TryAdd(name, id);
                //update parent node items.
                Put(pMeta.Id, FromItem(pMeta));
                //put item node.
                Put(id, item);
                return ToItem(item);
            }
        }
        /// <summary>
        /// A null parent makes a node with pid 0 that is not entered into any parent's items. Such
        /// a node can be reached by id, but FindByPath's walk from the root does not reach it.
        /// </summary>
        public LtrMeta.Item CreateItem(LtrMeta.Item parent, string name, int attr, long lv, long rv, string stor, long size, long rcv = 0)
        {
            if (parent == null)
            {
                lock (m_seedMetux)
                {
                    var id = Seed++;
                    Store.Put("ltr.Seed", Seed);
                    var item = InternalCreate(0, id, name, attr, lv, rv, stor, size);
                    Put(id, item);
                    return ToItem(item);
                }
            }
            return CreateItem(parent.Id, name, attr, lv, rv, stor, size, rcv);
        }
        public LtrMeta.Item DeleteItem(long id)
        {
            lock (m_seedMetux)
            {
                // The node is unlinked from its parent's name map and that parent is saved before
                // the node's record is deleted. The value returned is the node as it was read
                // before deletion.
                MJDBLTRI ltrInfo = InternalGet(id);
                if (null != ltrInfo)
                {
                    long oid;
                    var pLtrInfo = InternalGet(ltrInfo.Pid);
                    pLtrInfo.TryRemove(ltrInfo.Name, out oid);
                    Put(pLtrInfo.Id, FromItem(pLtrInfo));
                    Delete(id);
                }
                return ltrInfo;
            }
        }
        /// <summary>
        /// Renames the node to the last segment of the target path and reparents it under the node
        /// found at the folder part of that path. The node, its old parent and its new parent are
        /// then all rewritten; a rename in place rewrites the one parent with both changes.
        /// </summary>
        public bool MoveTo(long id, string path)
        {
            lock (m_seedMetux)
            {
                var newParent = FindByPath(XPath.GetDirectory(path)) as MJDBLTRI;
                var curNode = InternalGet(id);
                var curParent = curNode.Pid == newParent.Id ? newParent : InternalGet(curNode.Pid);
                // The old name is kept so it can be removed from the old parent after curNode.Name
                // has been overwritten. It is removed first, so a rename that only changes case
                // keeps the entry.
                var tempPath = curNode.Name;

                curNode.Name = XPath.GetFileName(path);
                long x;
                curParent.TryRemove(tempPath, out x);

                newParent.TryAdd(curNode.Name, curNode.Id);
                curNode.Pid = newParent.Id;

                Put(newParent.Id, FromItem(newParent));
                Put(curNode.Id, FromItem(curNode));
                Put(curParent.Id, FromItem(curParent));
                return true;
            }
        }

        /// <summary>
        /// Moves an existing node under parent and keeps its name. The node is added to the new
        /// parent's map, its pid is switched, and the name is then removed from the old parent's
        /// map. Every record is reloaded by id, so the objects passed in only supply ids. The three
        /// copies are saved in the order new parent, node, old parent.
        /// </summary>
        public bool TryAddChild(LtrMeta.Item parent, LtrMeta.Item it)
        {
            lock (m_seedMetux)
            {
                var np = InternalGet(parent.Id);
                var ni = InternalGet(it.Id);
                var pi = InternalGet(ni.Pid);
                np.TryAdd(ni.Name, ni.Id);
                ni.Pid = np.Id;

                long x;
                pi.TryRemove(ni.Name, out x);

                Put(np.Id, FromItem(np));
                Put(ni.Id, FromItem(ni));
                Put(pi.Id, FromItem(pi));
                return true;
            }
        }
        /// <summary>
        /// The predicate edits the loaded copy and returns true to have it saved. A missing id, a
        /// null predicate or a false result writes nothing and returns false.
        /// </summary>
        public bool UpdateItem(long id, System.Predicate<LtrMeta.Item> pred)
        {
            lock (m_seedMetux)
            {
                JNode node;
                if (!TryGet(id, out node))
                {
                    return false;
                }
                var item = ToItem(node);
                if (null != pred && pred(item))
                {
                    Put(id, FromItem(item));
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        public LtrMeta.Item GetRoot()
        {
            // The root is the record stored under id 0.
            return InternalGet(0);
        }
        public LtrMeta.Item GetParent(long id)
        {
            lock (m_seedMetux)
            {
                var node = InternalGet(id);
                // Returns null only when the node itself reads as null. Otherwise it returns the
                // record under its pid, which is node 0 for nodes created without a parent.
                return null == node ? null : InternalGet(node.Pid);
            }
        }
        public LtrMeta.Item GetItem(long id)
        {
            return InternalGet(id);
        }

        public LtrMeta.Item GetChild(long id, string name)
        {
            lock (m_seedMetux)
            {
                var pitem = InternalGet(id);
                G.Verify(null != pitem, "ERROR_INTERNAL_ERROR");
                long id0; ;
                // Name matching goes through TryGet, which lowercases the name, and an unknown
                // name gives null.
                if (pitem.TryGet(name, out id0))
                {
                    return InternalGet(id0);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Being an iterator, it reads the parent only when enumeration starts and loads each child
        /// as it is reached, without the lock. Children come in the order of the parent's items
        /// fields.
        /// </summary>
        public System.Collections.Generic.IEnumerable<LtrMeta.Item> ListChildren(long id)
        {
            var pitem = InternalGet(id);
            G.Verify(null != pitem, "ERROR_INTERNAL_ERROR");
            foreach (var field in pitem.Items.Fields)
            {
                var id0 = (long)field.Value;
                yield return InternalGet(id0);
            }
        }

        /// <summary>
        /// Every read goes through here, so each call yields a fresh MJDBLTRI. Changes to it are
        /// stored only through Put(id, FromItem(...)).
        /// </summary>
        JdbLtrSet.MJDBLTRI InternalGet(long id)
        {
            return ToItem(Get(id));
        }
        /// <summary>
        /// Items holds the node returned for "items". TryAdd and TryRemove then edit it before
        /// FromItem writes it back.
        /// </summary>
        MJDBLTRI ToItem(JNode n)
        {
            return new MJDBLTRI()
            {
                Pid = (long)n["pid"],
                Id = (long)n["id"],
                Name = (string)n["name"],
                Attr = (int)n["attr"],
                LV = (long)n["lv"],
                RV = (long)n["rv"],
                RCV = (long)n["rcv"],
                Stor = (string)n["stor"],
                Size = (long)n["size"],
                Items = n["items"]
            };
        }

        JNode FromItem(MJDBLTRI it)
        {
            return JNode.Create(new { it.Pid, it.Id, it.Name, it.Attr, it.LV, it.RV, it.RCV, it.Stor, it.Size, it.Items });
        }

        JNode InternalCreate(long pid, long id, string name, int attr, long lv, long rv, string stor, long size)
        {
            // A new node starts with an empty items object and RCV 0.
            return JNode.Create(new { Pid = pid, Id = id, Name = name, Attr = attr, LV = lv, RV = rv, RCV = 0, Stor = stor, Size = size, items = new { } });               
        }

        /// <summary>
        /// Working copy of one node: the shared LtrMeta.Item fields plus the parent id and the
        /// child-name map. Its helpers all lowercase the name first.
        /// </summary>
        internal class MJDBLTRI : LtrMeta.Item
        {
            public long Pid;
            public JNode Items;
            public bool TryAdd(string name, long id)
            {
                // Any exception while setting the entry is swallowed and reported as false.
                try
                {
                    var key = name.ToLowerInvariant();
                    Items[key] = id;
                    return true;
                }
                catch
                {
                }
                return false;
            }
            public bool TryGet(string name, out long v)
            {
                var key = name.ToLowerInvariant();
                // If the lookup or the cast to long throws, v is set to 0 and false is returned.
                try
                {
                    v = (long)Items[key];
                    return true;
                }
                catch
                {
                    v = 0;
                }
                return false;
            }
            public bool TryRemove(string name, out long v)
            {
                var key = name.ToLowerInvariant();
                // Unlike the other helpers, this one has no try block. The removed id is reported
                // only when the stored value is an integer, otherwise 0, and the result is
                // whatever Items.Remove returns.
                var n = Items[key];
                v = n.IsInteger ? n.IntValue : 0;
                return Items.Remove(key);
            }
        }
    }
    
}
