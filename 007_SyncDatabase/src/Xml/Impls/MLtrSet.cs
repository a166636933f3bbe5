/*
 * Keeps a tree of items in memory, with each item reachable two ways: by numeric id through Items
 * and by lowercased name through its parent's Children. CreateItem draws ids from Seed and links
 * each new item under its parent, or makes it the Root when no root exists yet. Path lookups start
 * at Root and step down one name at a time through GetChild. MoveTo and TryAddChild re-link an
 * item under another parent, and the delete methods walk a whole subtree and take it out of both
 * maps. Each change ends by handing a SyncPersistCommand for Store to Execute.
 */
using Sync.Common;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Sync.Database.Xml.Impls
{
    class MLtrSet : DataSet, ILtrSet
    {
        public DataManager Manager { get; }

        /// <summary>
        /// Only CreateItem takes this lock, so it serializes id allocation and child insertion
        /// against other CreateItem calls only.
        /// </summary>
        object m_metux;

        /// <summary>
        /// Last id handed out; each new item gets Seed + 1.
        /// </summary>
        internal long Seed;
        internal LMPItem Root;
        /// <summary>
        /// Every item of the tree by id, including Root, so id lookups never walk the tree.
        /// </summary>
        internal ConcurrentDictionary<long, LMPItem> Items { get; }

        public MLtrSet(DataManager dm, SyncStore store) : base(store)
        {
            Manager = dm;
            m_metux = new object();
            Items = new ConcurrentDictionary<long, LMPItem>();
        }

        public LtrMeta.Item FindByPath(string path)
        {
            var root = GetRoot();
            // Resolves each name of the path as a child of the node reached so far, starting from
            // Root.
            return XTree.GetNode(root, path, (it,n) => GetChild(it.Id, n));
        }

        public LtrMeta.Item CreateItem(long pid, string name, int attr, long lv, long rv, string stor = "", long size = 0, long rcv = 0)
        {
            var parent = GetItem(pid);
            return CreateItem(parent, name, attr, lv, rv, stor, size, rcv);
        }

        public LtrMeta.Item CreateItem(LtrMeta.Item parent, string name, int attr, long lv, long rv, string stor = "", long size = 0, long rcv = 0)
        {
            lock (m_metux)
            {
                LMPItem par = parent as LMPItem;
                LMPItem it = new LMPItem()
                {
                    Parent = par,
                    Name = name,
                    Attr = attr,
                    LV = lv,
                    RV = rv,
                    Size = size,
                    Stor = stor,
                    RCV = rcv,
                };

                // A null parent is accepted only while there is no Root yet, so the tree can hold
                // one parentless item.
                G.Verify(parent != null || Root == null, "ERROR_INTERNAL_ERROR");

                if (parent != null)
                {
                    // Children are keyed by lowercased name, so "Doc" and "doc" under one parent
                    // collide and the second TryAdd fails.
                    var k = it.Name.ToLowerInvariant();
                    var ckret = par.Children.TryAdd(k, it);
                    G.Verify(ckret, "ERROR_INTERNAL_ERROR");
                }
                else
                {
                    Root = it;
                }

                // With Seed at 5 the new item is stored under 6, gets Id 6, and Seed becomes 6.
                var seed = Seed + 1;
                var itret = Items.TryAdd(seed, it);

                it.Id = Seed = seed;
                G.Verify(itret, "ERROR_INTERNAL_ERROR");
                Execute(new Cmds.SyncPersistCommand(Store));

                return it;
            }
        }

        /// <summary>
        /// Renames and moves the item to the folder part of path. On a name clash it returns false,
        /// and item.Name is set back to the old name.
        /// </summary>
        public bool MoveTo(long id, string path)
        {
            var dir = XPath.GetDirectory(path);
            var fnm = XPath.GetFileName(path);

            var parent = FindByPath(dir);
            var item = GetItem(id);

            var oldName = item.Name;
            // The new name must be on the item before the call, because InternalTryAddChild builds
            // the new child key from it.Name and uses oldName only to find the entry to remove.
            item.Name = XPath.GetFileName(path);

            var moved = false;
            try
            {
                moved = InternalTryAddChild(parent, item, oldName);
            }
            finally
            {
                // Runs on a false result and on an exception alike, so the item never keeps a name
                // it is not filed under.
                if (!moved)
                    item.Name = oldName;
            }
            return moved;
        }

        public bool TryAddChild(LtrMeta.Item parent, LtrMeta.Item it)
        {
            return InternalTryAddChild(parent, it, it.Name);
        }

        bool InternalTryAddChild(LtrMeta.Item parent, LtrMeta.Item it, string oldName)
        {
            var par = parent as LMPItem;
            var item = it as LMPItem;

            // The item must have a non-zero id and a current parent, so Root cannot be re-linked
            // this way.
            G.Verify(item != null && item.Id != 0, "ERROR_INTERNAL_ERROR");
            G.Verify(par != null && item.Parent != null, "ERROR_INTERNAL_ERROR");

            var newKey = it.Name.ToLowerInvariant();
            var oldKey = oldName.ToLowerInvariant();

            var oldParent = item.Parent;

            // Adding under the new key comes first; if that key is taken nothing has changed yet,
            // and only on success are Parent and the old entry updated.
            if (par.Children.TryAdd(newKey, item))
            {
                item.Parent = par;
                oldParent.Children.TryRemove(oldKey, out _);
                Execute(new Cmds.SyncPersistCommand(Store));
                return true;
            }

            return false;
        }

        public LtrMeta.Item DeleteItem(long id)
        {
            var it = GetInternalItem(id);
            // An unknown id returns null and removes nothing.
            if (it == null) return it;

            var ret = InternalRemoveItem(it);
            G.Verify(ret, "ERROR_INTERNAL_ERROR");
            return it;
        }

        public LtrMeta.Item DeleteItem(LtrMeta.Item parent, string name)
        {
            G.Verify(parent != null, "ERROR_INTERNAL_ERROR");
            var par = parent as LMPItem;
            var it = par.GetChild(name);
            if (it != null)
            {
                var ret = InternalRemoveItem(it);
                G.Verify(ret, "ERROR_INTERNAL_ERROR");
                Execute(new Cmds.SyncPersistCommand(Store));
            }
            return it;
        }

        public bool UpdateItem(long id, Predicate<LtrMeta.Item> update)
        {
            var item = GetItem(id);
            // The predicate edits the item in place and returns whether it changed anything; only
            // then is a persist command executed.
            if (update(item))
            {
                Execute(new Cmds.SyncPersistCommand(Store));
                return true;
            }
            return false;
        }

        public LtrMeta.Item GetRoot()
        {
            return Root;
        }

        public LtrMeta.Item GetParent(long id)
        {
            var it = GetInternalItem(id);
            return it == null ? null : it.Parent;
        }

        public LtrMeta.Item GetItem(long id)
        {
            return GetInternalItem(id);
        }

        public LtrMeta.Item GetChild(long id, string name)
        {
            // The id must exist: an unknown id leaves item null and the Children access throws
            // NullReferenceException.
            var item = GetItem(id) as LMPItem;
            LMPItem ret = null;
            var k = name.ToLowerInvariant();

            if (item.Children.TryGetValue(k, out ret))
                return ret;
            return null;
        }

        public IEnumerable<LtrMeta.Item> ListChildren(long id)
        {
            // Because this method is an iterator, the existence check runs on first enumeration,
            // not when ListChildren is called.
            var item = GetInternalItem(id, true);
            foreach (var x in item.Children)
            {
                yield return x.Value;
            }
        }

#region implements

        internal class LMPItem : LtrMeta.Item
        {
            public LMPItem Parent;
            /// <summary>
            /// Keyed by lowercased child name; TryRemove and GetChild lowercase their argument, so
            /// callers may pass any case.
            /// </summary>
            public ConcurrentDictionary<string, LMPItem> Children = new ConcurrentDictionary<string, LMPItem>();

            public override string ToString()
            {
                return $"{Name}({LV},{RV})";
            }

            public IEnumerable<LMPItem> List()
            {
                foreach (var x in Children)
                {
                    yield return x.Value;
                }
            }

            public LMPItem TryRemove(string name)
            {
                LMPItem ret = null;
                if (Children.TryRemove(name.ToLowerInvariant(), out ret))
                    return ret;
                return null;
            }

            public LMPItem GetChild(string name)
            {
                LMPItem ret = null;
                Children.TryGetValue(name.ToLowerInvariant(), out ret);
                return ret;
            }
        }

        internal LMPItem GetInternalItem(long id, bool verify = false)
        {
            LMPItem ret = null;
            var b = Items.TryGetValue(id, out ret);
            // The non-short-circuit test is false only when verify is set and the id is absent.
            G.Verify(!verify | b, "LERR_LTR_FILE_NOT_FOUND");
            return ret;
        }

        internal bool InternalRemoveItem(LMPItem item)
        {
            // For each node of the subtree the callback unlinks it from its parent by name and
            // drops it from Items by id.
            var ret = XTree.ProcessNode(item, x => x.List(), (p, c) =>
            {
                // A null parent means the subtree's own top node, whose parent is taken from
                // item.Parent.
                p = p ?? item.Parent;

                LMPItem rmit = null;
                if (p != null)
                    rmit = p.TryRemove(c.Name);

                LMPItem tm;
                Items.TryRemove(c.Id, out tm);

                // A node counts as removed when the object taken from the parent's children is the
                // same one taken from Items.
                return rmit == tm;
            });
            Execute(new Cmds.SyncPersistCommand(Store));
            return ret;
        }

#endregion
    }
}
