/*
 * Checks a sync engine's state against an expected XML snapshot. VerifyContext checks local files,
 * remote files, the local tree and the operation queue from the lfs, rfs, ltr and opq elements,
 * and VerifyControl checks backups under bks. The three trees go through XmlKit.CompareTree with
 * one comparer each. BeginCompare indexes a directory's children by lower-cased name, Compare
 * removes and checks the child each XML element names, and EndCompare asserts nothing is left, so
 * Compare works only after BeginCompare for the same directory. The queue and the backups are flat
 * lists, checked by counting down from the stored entry count.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Collections.Concurrent;
using System.Linq;

using Sync.Engines;
using Sync.Models;
using Sync.Database;
using Sync.Controls;
using Sync.Engines.Impls;
using Sync.Impls;
using Sync.Common;
using M = Sync.Common.Test.Assert;

using Nano.Json;

namespace Sync.Tests
{
    public class XTestKit
    {
        /// <summary>
        /// Each Verify call asserts internally, and a false result, such as an entry the XML does
        /// not list, is asserted here, so a mismatch throws.
        /// </summary>
        public static bool VerifyContext(SyncContext ctx, XmlElement e)
        {
            XmlElement lfs_e = XmlKit.SelectSingle(e, "lfs");
            M.IsTrue(VerifyLfs(ctx, lfs_e));

            XmlElement rfs_e = XmlKit.SelectSingle(e, "rfs");
            M.IsTrue(VerifyRfs(ctx, rfs_e));

            XmlElement ltr_e = XmlKit.SelectSingle(e, "ltr");
            M.IsTrue(VerifyLtr(ctx, ltr_e));

            XmlElement opq_e = XmlKit.SelectSingle(e, "opq");
            M.IsTrue(VerifyOpq(ctx, opq_e));

            return true;
        }
        public static bool VerifyRfs(SyncContext ctx, XmlElement e)
        {
            // Starts the remote comparison at the entry found for the context's Uri.
            MRfs rfs = ctx.Engine.Rfs as MRfs;
            MRFI r_dir = rfs.FindByUri(ctx.Uri);

            XmlRFSComparer cmp = new XmlRFSComparer() { Rfs = rfs };
            return XmlKit.CompareTree(e, r_dir, cmp);
        }

        public static bool VerifyLfs(SyncContext ctx, XmlElement e)
        {
            MLfs lfs = ctx.Engine.Lfs as MLfs;
            MLFI lfi = lfs.FindByPathX("");

            XmlLFSComparer cmp = new XmlLFSComparer() { Lfs = lfs };
            return XmlKit.CompareTree(e, lfi, cmp);
        }
        public static bool VerifyLtr(SyncContext ctx, XmlElement e)
        {
            SyncLtr ltr = ctx.Engine.Ltr as SyncLtr;
            NodeInfo root = ltr.GetNode("./");

            XmlLTRComparer cmp = new XmlLTRComparer() { Ltr = ltr };
            return XmlKit.CompareTree(e, root, cmp);
        }
        public static bool VerifyOpq(SyncContext ctx, XmlElement e)
        {
            SyncOpq mop = ctx.Engine.Opq as SyncOpq;
            // Stored ops are keyed by lower-cased path, so XML paths are matched without regard to
            // case. Two stored ops whose paths differ only in case make ToDictionary throw.
            Dictionary<String, OpMeta.Item> dict = mop.Set.ListAll().ToDictionary(x => x.Path.ToLowerInvariant());
            // count starts at the number of stored ops and drops once per matched XML entry. A
            // stored op the XML does not list keeps it above zero, and the method returns false.
            int count = dict.Count;
            foreach (XmlNode n in e.ChildNodes)
            {
                // Every child of e is read as an element with a path attribute.
                XmlElement sube = n as XmlElement;
                String path = sube.GetAttribute("path");
                String lpath = path.ToLowerInvariant();

                OpMeta.Item item;
                M.IsTrue(dict.TryGetValue(lpath, out item));
                M.IsNotNull(item);
                // After the case-insensitive lookup, the stored path must also equal the XML path
                // as written.
                M.AreEqual(path, item.Path);
                count--;

                String op = sube.GetAttribute("op");
                G.Verify(op != null, G.ERROR_INTERNAL_ERROR);

                M.IsTrue(XmlKit.Compare(sube, "op", item.Op, true));
                // Which fields are checked depends on op. A download checks rv and stor, an upload
                // checks lv and uri, and any other op checks path, uri, stat, msg, lv, rv and st.
                if (XmlKit.Compare(sube, "op", OpType.Download.ToString(), true))
                {
                    M.IsTrue(XmlKit.Compare(sube, "rv", item.RV.ToString()));
                    M.IsTrue(XmlKit.Compare(sube, "stor", item.Stor));
                }
                else if (XmlKit.Compare(sube, "op", OpType.Upload.ToString(), true))
                {
                    M.IsTrue(XmlKit.Compare(sube, "lv", item.LV.ToString()));
                    M.IsTrue(XmlKit.Compare(sube, "uri", item.Uri.ToString()));
                }
                else
                {
                    M.IsTrue(XmlKit.Compare(sube, "path", item.Path.ToString()));
                    M.IsTrue(XmlKit.Compare(sube, "uri", item.Uri.ToString()));
                    M.IsTrue(XmlKit.Compare(sube, "stat", item.Stat.Stat));
                    M.IsTrue(XmlKit.Compare(sube, "msg", item.Stat.Message));
                    M.IsTrue(XmlKit.Compare(sube, "lv", item.LV.ToString()));
                    M.IsTrue(XmlKit.Compare(sube, "rv", item.RV.ToString()));
                    M.IsTrue(XmlKit.Compare(sube, "st", item.ST.ToString(), true));
                }
            }

            bool r = count == 0;
            return r;
        }

        public static bool VerifyControl(SyncControler ctrl, XmlElement e)
        {
            XmlElement bks_e = XmlKit.SelectSingle(e, "bks");
            M.IsTrue(VerifyBackups(ctrl, bks_e));
            return true;
        }
        public static bool VerifyBackups(SyncControler ctrl, XmlElement e)
        {
            MBackupManager bkm = ctrl.Bkm as MBackupManager;
            ConcurrentDictionary<String, FileBackup> dict = bkm.Items;
            int count = dict.Count;
            foreach (XmlNode n in e.ChildNodes)
            {
                FileBackup bk;
                XmlElement sube = n as XmlElement;
                String path = sube.GetAttribute("path");
                // Backups are keyed by the id MakeBackupId derives from the path, so the lookup
                // goes through that same function rather than the raw path.
                String id = bkm.MakeBackupId(path);
                M.IsTrue(dict.TryGetValue(id, out bk));
                M.AreEqual(path, bk.Path);
                count--;

                // Each child element names one stored version by its lv attribute; long.Parse
                // throws FormatException on a non-numeric value.
                foreach (XmlNode sn in sube.ChildNodes)
                {
                    FileBackup.Item bi;
                    XmlElement subn = sn as XmlElement;
                    long lv = long.Parse(subn.GetAttribute("lv"));
                    // TryRemove takes each listed version out of the backup's Items, so this check
                    // changes the manager's state, and a second call on the same state fails here.
                    // Versions the XML does not list stay in place and are not checked.
                    M.IsTrue(bk.Items.TryRemove(lv, out bi));
                    M.IsTrue(lv == bi.LV);
                }
            }

            // True only when every backup in the manager was listed.
            return count == 0;
        }
        /// <summary>
        /// Compares one remote directory level at a time. Children holds the entries of the
        /// directory most recently passed to BeginCompare and is cleared on each call.
        /// </summary>
        private class XmlRFSComparer : XmlKit.IXmlElementComparer<MRFI>
        {
            public MRfs Rfs;
            public ConcurrentDictionary<String, MRFI> Children = new ConcurrentDictionary<String, MRFI>();
            public bool BeginCompare(XmlElement e, MRFI info)
            {
                // A non-directory returns false before Children is touched.
                if (!info.IsDirectory()) return false;

                Children.Clear();
                ConcurrentDictionary<String, MRFI> mbs = info.Items;
                foreach (KeyValuePair<String, MRFI> kvp in mbs)
                {
                    MRFI minfo = kvp.Value;
                    String name = minfo.Name.ToLowerInvariant();
                    // Names that differ only in case collide here, so TryAdd returns false and
                    // that result goes to G.Verify.
                    bool r = Children.TryAdd(name, minfo);
                    G.Verify(r, G.ERROR_INTERNAL_ERROR, "XmlRFSComparer.BeginCompare: try add failed");
                }
                return true;
            }
            public bool Compare(XmlElement sube, out MRFI child)
            {
                String name = sube.GetAttribute("name");
                String lname = name.ToLowerInvariant();
                // Removing the child marks it as seen, so EndCompare can find entries the XML left
                // out. A name the XML lists but the directory lacks fails this assertion.
                M.IsTrue(Children.TryRemove(lname, out child));
                M.AreEqual(name, child.Name, true);

                // Each attribute is compared with the child's value as text, so the XML must hold
                // exactly what ToString yields, e.g. size "1024" for a Size of 1024.
                M.IsTrue(XmlKit.Compare(sube, "atime", child.ATime.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "ctime", child.CTime.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "rsmtime", child.RSMTime.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "rights", child.Rights.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "size", child.Size.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "attr", child.Attr.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "stor", child.Stor.ToString()));
                return true;
            }
            public bool EndCompare()
            {
                // Any child still in Children was not named by the XML, which means the directory
                // holds an unexpected entry.
                M.IsTrue(Children.Count == 0);
                return true;
            }
        }
        /// <summary>
        /// Follows the same scheme as the remote comparer, but for local entries: it checks mtime
        /// in place of rsmtime and leaves out rights and stor.
        /// </summary>
        private class XmlLFSComparer : XmlKit.IXmlElementComparer<MLFI>
        {
            public MLfs Lfs;
            public ConcurrentDictionary<String, MLFI> Children = new ConcurrentDictionary<String, MLFI>();
            public bool BeginCompare(XmlElement e, MLFI info)
            {
                if (!info.IsDirectory()) return false;

                Children.Clear();
                ConcurrentDictionary<String, MLFI> mbs = info.Items;
                foreach (KeyValuePair<String, MLFI> kvp in info.Items)
                {
                    MLFI minfo = kvp.Value;
                    String name = minfo.Name.ToLowerInvariant();
                    bool r = Children.TryAdd(name, minfo);
                    G.Verify(r, G.ERROR_INTERNAL_ERROR, "XmlLFSComparer.BeginCompare: try add failed");
                }
                return true;
            }
            public bool Compare(XmlElement sube, out MLFI child)
            {
                String name = sube.GetAttribute("name");
                String lname = name.ToLowerInvariant();
                M.IsTrue(Children.TryRemove(lname, out child));
                M.AreEqual(name, child.Name, true);

                M.IsTrue(XmlKit.Compare(sube, "atime", child.ATime.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "ctime", child.CTime.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "mtime", child.MTime.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "size", child.Size.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "attr", child.Attr.ToString()));
                return true;
            }
            public bool EndCompare()
            {
                M.IsTrue(Children.Count == 0);
                return true;
            }
        }
        /// <summary>
        /// Follows the same scheme for the local tree, except that a directory's children come from
        /// Ltr.Select rather than an Items dictionary. id, lv and rv are compared alongside size,
        /// attr and stor.
        /// </summary>
        private class XmlLTRComparer : XmlKit.IXmlElementComparer<NodeInfo>
        {
            public SyncLtr Ltr;
            public ConcurrentDictionary<String, NodeInfo> Children = new ConcurrentDictionary<String, NodeInfo>();
            public bool BeginCompare(XmlElement e, NodeInfo info)
            {
                if (!info.IsDirectory()) return false;

                Children.Clear();
                IEnumerable<NodeInfo> ms = Ltr.Select(info);
                foreach (NodeInfo minfo in ms)
                {
                    String name = minfo.Name.ToLowerInvariant();
                    bool r = Children.TryAdd(name, minfo);
                    G.Verify(r, G.ERROR_INTERNAL_ERROR, "XmlLTRComparer.BeginCompare: try add failed");
                }
                return true;
            }
            public bool Compare(XmlElement sube, out NodeInfo child)
            {
                String name = sube.GetAttribute("name");
                String lname = name.ToLowerInvariant();
                M.IsTrue(Children.TryRemove(lname, out child));
                M.AreEqual(name, child.Name, true);

                M.IsTrue(XmlKit.Compare(sube, "lv", child.LV.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "rv", child.RV.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "size", child.Size.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "attr", child.Attr.ToString()));
                M.IsTrue(XmlKit.Compare(sube, "stor", child.Stor.ToString()));
                // The node's Id must match the XML id as text, so the snapshot fixes node identity
                // as well as content.
                M.IsTrue(XmlKit.Compare(sube, "id", child.Id.ToString()));
                return true;
            }
            public bool EndCompare()
            {
                M.IsTrue(Children.Count == 0);
                return true;
            }
        }
    }
}
