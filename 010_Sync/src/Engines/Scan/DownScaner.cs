/*
 * Walks a remote directory tree depth-first and reconciles each remote entry with the local tree
 * store (Ltr) and the local disk (Engine.Lfs). Start seeds a cursor with the remote root, creates
 * the processor that owns every Deal handler, then loops. An unprocessed item goes through
 * ProcItem to an add, check or merge handler. If the item ends Ready, its remote children are
 * listed, tree children missing remotely go to delete handlers, and the children are pushed onto
 * the cursor. A processed item that is peeked again is finished by MarkProcedItem and popped.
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
    class DownScaner : Scanner
    {
        /// <summary>
        /// Set by PrepareScan on each Start and null before then; every Deal call below goes
        /// through it.
        /// </summary>
        public IScanDownProcesser Proc { get; private set; }
        

        public DownScaner(SyncEngine engine, ScanContext sc)
            : base(engine, sc)
        {
        }

        /// <summary>
        /// CompleteScan sits in the finally block, so it runs even when preparation or the walk
        /// throws; the exception still reaches the caller.
        /// </summary>
        public override void Start(ScanContext ctx)
        {
            try
            {
                using (new XStopWatch("down.Scan", "Scan {0}", ctx.Path))
                {
                    var cursor = PrepareScan(ctx);
                    Engine.PeekForNext();
                    DoScan(cursor);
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

        /// <summary>
        /// Seeds the cursor with one item for the scan root: no parent, the context path and the
        /// remote root entry RRoot. A fresh processor bound to this scanner and context is created
        /// here for each Start.
        /// </summary>
        private DownCursor PrepareScan(ScanContext cctx)
        {
            DownCursor cursor = new DownCursor(cctx);
            DownCursor.Item rootItem = cursor.Create(null, cctx.Path, cctx.RRoot);
            cursor.Push(rootItem);
            this.Proc = new Cmm_ScanDownProcesser(this, cctx);

            return cursor;
        }

        /// <summary>
        /// Only the processed branch pops, so an item leaves the cursor only after its status
        /// counts as processed. An item that ProcItem leaves unprocessed is peeked and tried again
        /// on the next pass.
        /// </summary>
        private void DoScan(DownCursor cursor)
        {
            while (!cursor.IsEmpty())
            {
                var item = cursor.Peek();

                if (item.IsProcessed())
                {
                    // A false result keeps the item on top; Engine.PeekForNext is called before
                    // the same item is checked again.
                    if (MarkProcedItem(item))
                        cursor.Pop();
                    else
                        Engine.PeekForNext();
                    continue;
                }
                else
                {
                    Engine.PeekForNext();
                    // Children are listed only when processing leaves the item Ready; an item
                    // processed into any other status is finished without descending into it.
                    if (ProcItem(item))
                    {
                        var childs = EnumChild(item);
                        cursor.Contact(item, childs);
                    }
                }
            }
        }

        private void CompleteScan(ScanContext cctx)
        {
            Log.ad("TODO", "CompleteScan");
        }

        /// <summary>
        /// Returns the remote children of a directory item and, along the way, runs a delete
        /// handler for each tree child whose LCName is not in the remote listing. Example: remote
        /// a.txt and b against tree children a.txt and c sends c to ProcDeleteChildItem and returns
        /// a.txt and b. The item becomes Scaned only after all deletions pass.
        /// </summary>
        private List<RFileInfo> EnumChild(DownCursor.Item item)
        {
            var ctx = item.Ctx;
            RFileInfo pri = item.Info;
            NodeInfo pni = ctx.Ltr.GetNode(item.Path);

            var dic = new Dictionary<string, RFileInfo>();
            try
            {
                IEnumerable<RFileInfo> rfis;
                rfis = ctx.Rfs.List(pri);
                foreach (var child in rfis)
                {
                    string key = child.LCName;
                    // Dictionary.Add throws on a repeated key, so two remote children with the
                    // same LCName end as an ERROR_INTERNAL_ERROR SyncException for this directory.
                    dic.Add(key, child);
                }
            }
            catch (XError ex)
            {
                // XError keeps its own status code, while other failures become
                // ERROR_INTERNAL_ERROR; both are reported against the directory path.
                throw new SyncException(ex.Stat, item.Path, ex.Message, ex);
            }
            catch (Exception ex)
            {
                throw new SyncException("ERROR_INTERNAL_ERROR", item.Path, ex.Message, ex);
            }

            var subs = ctx.Ltr.List(pni);
            foreach (var sub in subs)
            {
                string key = sub.LCName;
                RFileInfo rfi;
                if (dic.TryGetValue(key, out rfi))
                    continue;

                try
                {
                    // Deletion failures are reported against the child's full path rather than the
                    // parent's.
                    var ret = ProcDeleteChildItem(item, sub);
                    G.Verify(ret);
                }
                catch (XError ex)
                {
                    string full_path = XPath.FullPath(item.Path, sub.Name);
                    throw new SyncException(ex.Stat, full_path, ex.Message, ex);
                }
                catch (Exception ex)
                {
                    string full_path = XPath.FullPath(item.Path, sub.Name);
                    throw new SyncException("ERROR_INTERNAL_ERROR", full_path, ex.Message, ex);
                }
            }

            item.Status = DownCursor.ItemStatus.Scaned;
            return dic.Values.ToList();
        }

        /// <summary>
        /// Picks the handler by comparing the tree node with the remote entry: no node means the
        /// entry is new (add), RV equal to the remote Version means check, and any other version
        /// means merge. For example RV 3 against remote Version 4 takes the merge path. The
        /// handlers' XResult is not read here; the item status decides whether EnumChild runs.
        /// </summary>
        private bool ProcItem(DownCursor.Item item)
        {
            var ctx = item.Ctx;
            RFileInfo ri = item.Info;
            var rcs = new Dictionary<string, RFileInfo>();

            try
            {
                NodeInfo lni = ctx.Ltr.GetNode(item.Path);
                if (lni == null)
                {
                    ProcAddItem(item, out lni);
                }
                else
                {
                    if (lni.RV == ri.Version)
                    {
                        ProcCheckItem(item, lni);
                    }
                    else
                    {
                        ProcMergeItem(item, lni);
                    }
                }
            }
            catch (XError ex)
            {
                throw new SyncException(ex.Stat, item.Path, ex.Message, ex);
            }
            catch(Exception ex)
            {
                throw new SyncException("ERROR_INTERNAL_ERROR", item.Path, ex.Message, ex);
            }

            return item.IsReady();
        }

        /// <summary>
        /// Splits on whether the disk has an entry at the path, then on the remote and disk kinds,
        /// giving six cases; handlers that take li by ref can replace it.
        /// </summary>
        private XResult ProcAddItem(DownCursor.Item item, out NodeInfo lni)
        {
            var ctx = item.Ctx;
            RFileInfo ri = item.Info;
            LFileInfo li = Engine.Lfs.GetInfo(item.Path);

            if (li == null)
            {
                if (ri.IsDirectory())
                    return Proc.DealAddDirectory(item, out lni);
                else
                    return Proc.DealAddFile(item, out lni);
            }
            else if (ri.IsDirectory())
            {
                if (li.IsDirectory())
                    return Proc.DealAddDirectoryToDirecotry(item, out lni, ref li);
                else
                    return Proc.DealAddDirectoryToFile(item, out lni, ref li);
            }
            else
            {
                if (li.IsDirectory())
                    return Proc.DealAddFileToDirectory(item, out lni, ref li);
                else
                    return Proc.DealAddFileToFile(item, out lni, ref li);
            }
        }

        /// <summary>
        /// Same six-way split as ProcAddItem, for entries whose node already holds the current
        /// remote version; a remote/disk kind mismatch goes to a Conflict handler.
        /// </summary>
        private XResult ProcCheckItem(DownCursor.Item item, NodeInfo lni)
        {
            var ret = XResult.OK;

            var ctx = item.Ctx;
            ILfs lfs = Engine.Lfs;
            ILtr ltr = ctx.Ltr;
            RFileInfo ri = item.Info;
            LFileInfo li = lfs.GetInfo(item.Path);

            if (li == null)
            {
                if (ri.IsDirectory())
                    return Proc.DealCheckDirectory(item, lni);
                else
                    return Proc.DealCheckFile(item, lni);
            }
            else if (ri.IsDirectory())
            {
                if (li.IsDirectory())
                    return Proc.DealCheckDirectoryMerge(item, lni, ref li);
                else
                    return Proc.DealCheckDirectoryConflict(item, lni, ref li);
            }
            else
            {
                if (!li.IsDirectory())
                    return Proc.DealCheckFileMerge(item, lni, ref li);
                else
                    return Proc.DealCheckFileConflict(item, lni, ref li);
            }
        }

        /// <summary>
        /// Adds the kind recorded in the tree node as a third axis: four cases when the disk has no
        /// entry and eight when it does. Example: remote file, tree node a directory and disk a
        /// directory leads to DealMergeFileConflictToDirectory, which takes lni by ref.
        /// </summary>
        private XResult ProcMergeItem(DownCursor.Item item, NodeInfo lni)
        {
            var ret = XResult.OK;

            var ctx = item.Ctx;
            ILfs lfs = Engine.Lfs;
            ILtr ltr = ctx.Ltr;
            RFileInfo ri = item.Info;
            LFileInfo li = lfs.GetInfo(item.Path);

            if (li == null)
            {
                if (ri.IsDirectory())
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
            else if (ri.IsDirectory())
            {
                if (lni.IsDirectory())
                {
                    if (li.IsDirectory())
                        return Proc.DealMergeDirectoryToDirectory(item, lni, ref li);
                    else
                        return Proc.DealMergeDirectoryToFile(item, lni, ref li);
                }
                else
                {
                    if (li.IsDirectory())
                        return Proc.DealMergeDirectoryConflictToDirectory(item, lni, ref li);
                    else
                        return Proc.DealMergeDirectoryConflictToFile(item, lni, ref li);
                }
            }
            else
            {
                if (!lni.IsDirectory())
                {
                    if (li.IsDirectory())
                        return Proc.DealMergeFileToDirecotry(item, lni, li);
                    else
                        return Proc.DealMergeFileToFile(item, lni, li);
                }
                else
                {
                    if (li.IsDirectory())
                        return Proc.DealMergeFileConflictToDirectory(item, ref lni, li);
                    else
                        return Proc.DealMergeFileConflictToFile(item, ref lni, li);
                }
            }
        }

        /// <summary>
        /// Called for a tree child absent from the remote listing. The disk is checked at the
        /// child's full path: no entry goes to DealDeleteItem, otherwise tree kind and disk kind
        /// choose a plain or a Conflict delete.
        /// </summary>
        private XResult ProcDeleteChildItem(DownCursor.Item pi, NodeInfo lni)
        {
            var ctx = pi.Ctx;
            ILfs lfs = Engine.Lfs;
            string path = XPath.FullPath(pi.Path, lni.Name);
            LFileInfo li = lfs.GetInfo(path);
            ILtr ltr = ctx.Ltr;

            if (li == null)
            {
                return Proc.DealDeleteItem(pi, lni);
            }
            else if (lni.IsDirectory())
            {
                if (li.IsDirectory())
                    return Proc.DealDeleteDirecotry(pi, lni, li);
                else
                    return Proc.DealDeleteDirecotryConflict(pi, lni, li);
            }
            else
            {
                if (!li.IsDirectory())
                    return Proc.DealDeleteFile(pi, lni, li);
                else
                    return Proc.DealDeleteFileConflict(pi, lni, li);
            }
        }
        
        /// <summary>
        /// Runs when a processed item is peeked again. For a directory that has a tree node, the
        /// remote version is written to it with SetRemoteVersion; files and missing nodes are only
        /// logged.
        /// </summary>
        private bool MarkProcedItem(DownCursor.Item item)
        {
            var ctx = item.Ctx;
            ILtr ltr = ctx.Ltr;
            RFileInfo info = item.Info;
            NodeInfo ni = ltr.GetNode(item.Path);

            if (ni != null && ni.IsDirectory())
            {
                ltr.SetRemoteVersion(ni, info.Version, 0);
            }

            Log.ad("down.MarkProcedItem", "{0}", info.Uri);
            return true;
        }

    }

}
