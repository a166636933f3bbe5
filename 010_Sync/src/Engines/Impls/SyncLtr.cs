/*
 * Presents an ILtrSet meta store as a tree of NodeInfo nodes, turning each stored item into a node
 * with LtrMetaDb.ToNode. Reads find items by path, or by a parent id plus a name, and child
 * listings are produced lazily and optionally filtered. Every write goes through Set.UpdateItem
 * with a lambda that changes the item's LV, RV, RCV, Stor, Attr or Size fields. All writers except
 * CleanPathRV then hand the item to LtrMetaDb.Update together with the caller's NodeInfo. Turning
 * a directory into a file first deletes the node's listed children.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Nano.Ext;
using Nano.Ext.Exts;
using Sync.Models;
using Sync.Common;
using Sync.Database;
using Nano.Ext.Logs;

namespace Sync.Engines.Impls
{
    class SyncLtr : ILtr
    {
        public SyncContext Ctx { get; private set; }
        public ILtrSet Set { get; private set; }

        public SyncLtr(SyncContext ctx, ILtrSet set)
        {
            Ctx = ctx;
            Set = set;
        }

        #region Meta Access

        /// <summary>
        /// Returns null when no item is stored at the cleaned path, so callers must test for a
        /// missing node.
        /// </summary>
        public NodeInfo GetNode(string path)
        {
            // clean path if with '/'.
            path = XPath.RemoveCurrent(path);

            // find in meta db.
            var item = Set.FindByPath(path);

            return item != null ? LtrMetaDb.ToNode(item) : null;
        }

        /// <summary>
        /// The lookup uses p.Id rather than a path, so p must be a node from this same store.
        /// </summary>
        public NodeInfo GetChild(NodeInfo p, string name)
        {
            var item = Set.GetChild(p.Id, name);

            return item != null ? LtrMetaDb.ToNode(item) : null;
        }

        /// <summary>
        /// Runs as an iterator, so Set is not read until the result is enumerated; it visits only
        /// direct children of lni, and a null predicate yields every child.
        /// </summary>
        public IEnumerable<NodeInfo> Select(NodeInfo lni, Predicate<NodeInfo> pre)
        {
            foreach (LtrMeta.Item childItem in Set.ListChildren(lni.Id))
            {
                var child = LtrMetaDb.ToNode(childItem);

                // filter?
                if (pre != null && !pre(child))
                    continue;

                // yield
                yield return child;
            }
        }

        /// <summary>
        /// Applies the context's FilterLni, so nodes rejected by that filter are hidden from
        /// callers that list through this method.
        /// </summary>
        public IEnumerable<NodeInfo> List(NodeInfo lni)
        {
            return Select(lni, Ctx.FilterLni);
        }
        #endregion

        #region For OpExecuter
        /// <summary>
        /// Returns Set.UpdateItem's own result for the change rather than computing success here.
        /// </summary>
        public bool SetLocalVersion(NodeInfo lni, long lv)
        {
            return Set.UpdateItem(lni.Id, x =>
            {
                x.LV = lv;
                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// rcv defaults to 0, so a call that omits it also clears any stored RCV.
        /// </summary>
        public bool SetRemoteVersion(NodeInfo lni, long rv, long rcv = 0)
        {
            return Set.UpdateItem(lni.Id, x =>
            {
                x.RV = rv;
                x.RCV = rcv;
                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Clears RV, RCV and Stor but keeps LV, Attr and Size.
        /// </summary>
        public bool CleanRemoteInfo(NodeInfo lni)
        {
            return Set.UpdateItem(lni.Id, x =>
            {
                x.RV = 0;
                x.Stor = "";
                x.RCV = 0;
                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Clean path's RV.
        /// </summary>
        /// <param name="syncPath"></param>
        public void CleanPathRV(string syncPath)
        {
            // Walks from syncPath up through each ancestor, each step taking XPath.GetDirectory of
            // the previous path and zeroing RV and RCV on every item found; ancestors with no
            // stored item are skipped.
            var path = syncPath;
            var metaItem = Set.FindByPath(path);

            while (true)
            {
                if (metaItem != null)
                {
                    // This lambda returns true without calling LtrMetaDb.Update, and the
                    // UpdateItem result is ignored.
                    Set.UpdateItem(metaItem.Id, x =>
                    {
                        x.RV = 0;
                        x.RCV = 0;
                        return true;
                    });
                }

                // reached the root?
                if (path == "")
                    return;

                var parent = XPath.GetDirectory(path);

                // Stops when GetDirectory returns its input unchanged, which would otherwise loop
                // forever on a top-level path that is not "".
                if (path == parent)
                    return;

                path = parent;
                metaItem = Set.FindByPath(path);
            }
        }

        public void ChangeNodeToDirectory(NodeInfo lni, LFileInfo lfi)
        {
            // G.Assert requires lfi to describe a directory; LV, Attr and Size come from the local
            // info while RV, RCV and Stor are cleared.
            G.Assert(lfi.IsDirectory());

            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.RV = 0;
                x.RCV = 0;
                x.LV = lfi.Version;
                x.Attr = lfi.Attr;
                x.Stor = "";
                x.Size = lfi.Size;
                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Resets the node to a bare directory: versions zero, Attr exactly the Directory flag,
        /// Stor cleared and Size zero.
        /// </summary>
        public void ChangeNodeToDirectory(NodeInfo lni)
        {
            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = 0;
                x.RV = 0;
                x.RCV = 0;
                x.Attr = (int)FileAttributes.Directory;
                x.Stor = "";
                x.Size = 0;
                return LtrMetaDb.Update(lni, x);
            });
        }
        /// <summary>
        /// RV is taken from rfi.Version and RCV from rfi.MTime, and LV is zeroed.
        /// </summary>
        public void ChangeNodeToDirectory(NodeInfo lni, RFileInfo rfi)
        {
            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = 0;
                x.Stor = "";
                x.RV = rfi.Version;
                x.RCV = rfi.MTime;
                x.Attr = rfi.Attr;
                x.Size = rfi.Size;

                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Writes the same fields as UpdateFileNode(lni, rfi, true): LV zeroed, the rest copied
        /// from rfi.
        /// </summary>
        public void ClearDownloadedFileNode(NodeInfo lni, RFileInfo rfi)
        {
            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = 0;
                x.Attr = rfi.Attr;
                x.Stor = rfi.Stor;
                x.RV = rfi.Version;
                x.RCV = rfi.MTime;
                x.Size = rfi.Size;

                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// With cleanLV false the stored LV is kept; RCV receives rfi.MTime.
        /// </summary>
        public void UpdateFileNode(NodeInfo lni, RFileInfo rfi, bool cleanLV)
        {
            var result = Set.UpdateItem(lni.Id, x =>
            {
                if (cleanLV)
                    x.LV = 0;

                x.Attr = rfi.Attr;
                x.Stor = rfi.Stor;
                x.RV = rfi.Version;
                x.RCV = rfi.MTime;
                x.Size = rfi.Size;

                return LtrMetaDb.Update(lni, x);
            });
        }
        /// <summary>
        /// RemoveChild runs before the update, so the node has no listed children by the time it
        /// becomes a file; only direct children found by Select are deleted here.
        /// </summary>
        public void ChangeNodeToFile(NodeInfo lni, LFileInfo lfi)
        {
            RemoveChild(lni);

            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = lfi.Version;
                x.RV = 0;
                x.RCV = 0;
                x.Stor = "";
                x.Attr = lfi.Attr;
                x.Size = lfi.Size;

                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Same order as the local overload, but versions, Stor and RCV come from the remote info
        /// and LV is zeroed.
        /// </summary>
        public void ChangeNodeToFile(NodeInfo lni, RFileInfo rfi)
        {
            RemoveChild(lni);

            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = 0;
                x.RV = rfi.Version;
                x.RCV = rfi.MTime;
                x.Stor = rfi.Stor;
                x.Attr = rfi.Attr;
                x.Size = rfi.Size;

                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Leaves RV and RCV untouched; Stor is always overwritten, with the stor argument or its
        /// default.
        /// </summary>
        public void UpdateFileNode(NodeInfo lni, LFileInfo lfi, string stor = "")
        {
            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = lfi.Version;
                x.Stor = stor;
                x.Attr = lfi.Attr;
                x.Size = lfi.Size;

                return LtrMetaDb.Update(lni, x);
            });
        }

        /// <summary>
        /// Sets versions, size and Stor directly but keeps the stored Attr; rcv defaults to 0.
        /// </summary>
        public void UpdateFileNode(NodeInfo lni, long lv, long rv, long size, string stor, long rcv = 0)
        {
            var result = Set.UpdateItem(lni.Id, x =>
            {
                x.LV = lv;
                x.RV = rv;
                x.RCV = rcv;
                x.Stor = stor;
                x.Size = size;

                return LtrMetaDb.Update(lni, x);
            });
        }

        public void RemoveNode(NodeInfo lni)
        {
            Set.DeleteItem(lni.Id);
        }

        /// <summary>
        /// Uses an accept-all predicate instead of List, so children hidden by FilterLni are
        /// deleted too.
        /// </summary>
        public void RemoveChild(NodeInfo lni)
        {
            var children = Select(lni, x => true);

            foreach (var x in children)
                Set.DeleteItem(x.Id);
        }

        /// <summary>
        /// Splits path into parent directory and name; G.Verify fails with
        /// LERR_LTR_INVALIED_DIRECTORY when the parent has no item, so parents must exist before
        /// their children are created.
        /// </summary>
        public NodeInfo CreateNode(string path, int attr, long lv = 0, long rv = 0, long size = 0, string stor = "")
        {
            var dir = XPath.GetDirectory(path);
            var name = XPath.GetFileName(path);

            var pnMeta = Set.FindByPath(dir);

            // such a directory?
            G.Verify(pnMeta != null, "LERR_LTR_INVALIED_DIRECTORY");

            // create item.
            var item = Set.CreateItem(pnMeta, name, attr, lv, rv, stor, size);

            return item != null ? LtrMetaDb.ToNode(item) : null;
        }

        public bool MoveNodeTo(NodeInfo lni, string syncPath)
        {
            return Set.MoveTo(lni.Id, syncPath);
        }
        #endregion
    }
}
