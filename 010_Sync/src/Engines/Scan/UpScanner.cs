/*
 * Walks the local directory tree from LRoot depth-first and reconciles each local entry with the
 * tree store through the processor's Deal handlers, mirroring the remote walk. An unprocessed item
 * goes to add or merge, depending on whether a tree node exists. A Ready item has its disk
 * children listed, and tree children missing on disk go to delete handlers together with the
 * directory's new disk entries. Processed items are popped. TryUploadDirectory separately walks a
 * whole local subtree and queues uploads through opq.CreateUpload.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Sync.Common;
using Sync.Models;
using Nano.Ext.Logs;
using Nano.Ext.Error;
using Sync.Engines.Proc;
using Sync.Common.Error;

namespace Sync.Engines.Scan
{
    class UpScanner : Scanner
    {
        public UpScanner(SyncEngine engine, ScanContext ctx) :
            base(engine, ctx)
        {
        }

        /// <summary>
        /// Created by PrepareScan on each Start; null before that.
        /// </summary>
        public IScanUpProcesser Proc { get; private set; }

        /// <summary>
        /// CompleteScan in the finally block runs even when the walk throws; the exception still
        /// reaches the caller.
        /// </summary>
        public override void Start(ScanContext ctx)
        {
            try
            {
                using (new XStopWatch("up.Scan", "Scan {0}", ctx.Path))
                {
                    var cursor_c = PrepareScan(ctx);
                    DoScan(cursor_c);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                CompleteScan(ctx);
            }
        }

        private UpCursor PrepareScan(ScanContext cctx)
        {
            UpCursor cursor = new UpCursor(cctx);
            UpCursor.Item rootItem = cursor.Create(cctx.Path, cctx.LRoot);
            cursor.Push(rootItem);
            this.Proc = new Cmm_ScanUpProcesser(this, cctx);

            return cursor;
        }

        /// <summary>
        /// Only the processed branch pops. An item that ProcItem leaves in Normal status is retried
        /// on the next pass, and one marked Error is popped on the following pass without listing
        /// children.
        /// </summary>
        private void DoScan(UpCursor cursor)
        {
            while (!cursor.IsEmpty())
            {
                var item = cursor.Peek();

                if (item.IsProcessed())
                {
                    if (MarkProcedItem(item))
                        cursor.Pop();
                    else
                        Engine.PeekForNext();
                }
                else
                {
                    Engine.PeekForNext();
                    if (ProcItem(item))
                    {
                        var childs = EnumChild(item);
                        cursor.Contact(item, childs);
                        continue;
                    }
                }
            }
        }

        private void CompleteScan(ScanContext item)
        {
            Log.ad("TODO", "CompleteScan");
        }

        /// <summary>
        /// Lists the disk children keyed by LCName and collects those without a tree child of the
        /// same name into ins. Tree children whose LCName is not on disk are passed, with ins, to
        /// the delete handlers. Example: disk a.txt and new.txt, tree a.txt and old.txt: new.txt
        /// lands in ins, old.txt goes to deletion with ins available, and a.txt and new.txt are
        /// returned.
        /// </summary>
        private List<LFileInfo> EnumChild(UpCursor.Item item)
        {
            var ctx = item.Ctx;
            LFileInfo pfi = item.Info;
            NodeInfo pni = ctx.Ltr.GetNode(item.Path);

            var dic = new Dictionary<string, LFileInfo>();
            var ins = new Dictionary<string, LFileInfo>();
            try
            {
                var flis = Engine.Lfs.List(pfi);
                foreach (var child in flis)
                {
                    var child_ni = Engine.Ltr.GetChild(pni, child.Name);
                    if (child_ni == null)
                    {
                        // A repeated LCName makes Add throw, which surfaces as
                        // ERROR_INTERNAL_ERROR for this directory.
                        ins.Add(child.LCName, child);
                    }
                    string key = child.LCName;
                    dic.Add(key, child);
                }
            }
            catch(XError ex)
            {
                throw new SyncException(ex.Stat, item.Path, ex.Message, ex);
            }
            catch (DirectoryNotFoundException)
            {
                // A directory removed during the scan yields no children. This return skips the
                // Scaned status, so the item stays Ready; that still counts as processed, so the
                // loop pops it next.
                return new List<LFileInfo>();
            }
            catch (Exception ex)
            {
                throw new SyncException("ERROR_INTERNAL_ERROR", item.Path, ex.Message, ex);
            }

            var subs = ctx.Ltr.List(pni);
            foreach (var sub in subs)
            {
                string key = sub.LCName; 
                LFileInfo li;
                if (dic.TryGetValue(key, out li))
                    continue;

                try
                {
                    var ret = ProcDeleteChildItem(item, sub, ins);
                    G.Verify(ret);
                }
                catch (XError ex)
                {
                    string path = XPath.FullPath(item.Path, sub.Name);
                    throw new SyncException(ex.Stat, path, ex.Message, ex);
                }
                catch (Exception ex)
                {
                    string path = XPath.FullPath(item.Path, sub.Name);
                    throw new SyncException("ERROR_INTERNAL_ERROR", path, ex.Message, ex);
                }

            }

            item.Status = UpCursor.ItemStatus.Scaned;
            return dic.Values.ToList();
        }

        /// <summary>
        /// SyncException is rethrown first, so one raised by a handler keeps its own status and
        /// path instead of being wrapped as an internal error.
        /// </summary>
        private bool ProcItem(UpCursor.Item item)
        {
            var ctx = item.Ctx;
            LFileInfo li = item.Info;

            try
            {
                NodeInfo lni = ctx.Ltr.GetNode(item.Path);
                // No tree node means the entry is new; otherwise it is merged, since the upload
                // walk has no separate check path.
                if (lni == null)
                {
                    XResult ret = ProcAddItem(item, out lni);
                }
                else
                {
                    XResult ret = ProcMergeItem(item, lni);
                }
            }
            catch (SyncException)
            {
                throw;
            }
            catch (XError ex)
            {
                throw new SyncException(ex.Stat, item.Path, ex.Message, ex);
            }
            catch (Exception ex)
            {
                throw new SyncException("ERROR_INTERNAL_ERROR", item.Path, ex.Message, ex);
            }

            // The handlers' XResults are not read; only a Ready status lets DoScan descend.
            return item.IsReady();
        }

        /// <summary>
        /// Directories and files go to separate add handlers; file adds run inside an XStopWatch
        /// named up.DealAddFile, with a begin line printed before the handler.
        /// </summary>
        private XResult ProcAddItem(UpCursor.Item item, out NodeInfo lni)
        {
            var ctx = item.Ctx;
            LFileInfo li = item.Info;
            XUri uri = GetUriBySyncPath(item.Path);
            if (li.IsDirectory())
            {
                return Proc.DealAddDirectory(item, out lni);
            }
            else
            {
                using (var sw = new XStopWatch("up.DealAddFile", "End Add ===============> {0}", li.FullName))
                {
                    sw.Print(true, "Begin Add ================>{0}", li.FullName);
                    return Proc.DealAddFile(item, out lni);
                }
            }
        }

        /// <summary>
        /// Splits on disk kind and tree-node kind: matching kinds merge, while differing kinds go
        /// to a Conflict handler.
        /// </summary>
        private XResult ProcMergeItem(UpCursor.Item item, NodeInfo lni)
        {
            var ctx = item.Ctx;
            LFileInfo li = item.Info;
            if (li.IsDirectory())
            {
                if (lni.IsDirectory())
                    return Proc.DealMergeDirectory(item, lni);
                else
                    return Proc.DealMergeDirectoryConflict(item, lni);
            }
            else
            {
                if (!lni.IsDirectory())
                    return Proc.DealMergeFile(item, lni);
                else
                    return Proc.DealMergeFileConflict(item, lni);
            }
        }

        /// <summary>
        /// No disk lookup is made, because the caller only gets here for a tree child absent from
        /// the disk listing. The node kind alone picks the handler, and toAdds lets the handler see
        /// the directory's new entries.
        /// </summary>
        private XResult ProcDeleteChildItem(UpCursor.Item parent, NodeInfo lni, Dictionary<string, LFileInfo> toAdds)
        {
            string path = XPath.Combine(parent.Path, lni.Name);
            XUri uri = GetUriBySyncPath(path);
            XResult ret = XResult.OK;
            if (lni.IsDirectory())
            {
                return Proc.DealDeleteSubDirectory(parent, lni, toAdds);
            }
            else
            {
                return Proc.DealDeleteSubFile(parent, lni, toAdds);
            }
        }
        
        /// <summary>
        /// Nothing is written to the tree when an item completes on upload; the method only logs.
        /// </summary>
        private bool MarkProcedItem(UpCursor.Item item)
        {
            var ctx = item.Ctx;
            ILtr ltr = ctx.Ltr;
            LFileInfo lfi = item.Info;

            Log.ad("Up.MarkItem", "{0}", item.Path);
            return true;
        }

        /// <summary>
        /// Brings the tree and the upload queue up to date for every entry under lfi. A directory
        /// gets a node if it has none, and a file-kind node is switched to a directory. A file is
        /// queued when it has no node, its Version differs from LV, or force is set; for example,
        /// Version 7 with LV 7 is queued only with force. The callback returns true for every
        /// entry, and an XError from the walk becomes the returned XResult.
        /// </summary>
        public XResult TryUploadDirectory(ScanContext ctx, UpCursor.Item item, LFileInfo lfi, NodeInfo lni, bool force = false)
        {
            var lfs = ctx.Lfs;
            var ltr = ctx.Ltr;
            var opq = ctx.Opq;
            XUri uri = GetUriBySyncPath(item.Path);

            XResult ret = XResult.OK;
            try
            {
                XTree.ProcNode<LFileInfo> procNode = (p, cfi) =>
                {
                    string path = ctx.GetSyncPath(cfi.FullName);
                    var cni = ltr.GetNode(path);
                    if (cfi.IsDirectory())
                    {
                        cni = cni ?? ltr.CreateNode(path, cfi.Attr, cfi.Version, 0, 0, "");
                        if (!cni.IsDirectory())
                        {
                            ltr.ChangeNodeToDirectory(cni, cfi);
                        }
                        return true;
                    }
                    else
                    {
                        // For a new file the upload is queued while cni is still null; the node is
                        // created right after.
                        if (cni == null || cni.LV != cfi.Version || force)
                        {
                            // The upload is queued with the child entry cfi and its node.
                            OpInfo info = opq.CreateUpload(path, cfi, cni);

                            cni = cni ?? ltr.CreateNode(path, cfi.Attr, cfi.Version, 0, 0, "");
                            return true;
                        }

                        return true;
                    }
                };
                XTree.Traverse(lfi, new XTree.EnumNode<LFileInfo>(
                    (LFileInfo p) => LfsEnumChild(lfs, p)), procNode);
                return ret;
            }
            catch (XError e)
            {
                ret = XResult.Parse(e);
            }

            return ret;
       }
    }
}
