/*
 * Decides, for each local item met while scanning upward, what to change on the remote side and in
 * the node tree: create remote directories, queue uploads, resolve file/directory type conflicts,
 * and remove or rename remote children that have no local counterpart. Every Deal method first
 * checks the sync direction in the context, and in only-down mode it changes nothing and returns
 * OK. Work goes through the shared context: Rfs for remote calls, Ltr for nodes, Lfs for local
 * lookups and Opq for queued operations. Failures and unresolved conflicts are posted to Opq as
 * events rather than retried here. Each item ends marked Done or Ready.
 */
namespace Sync.Engines.Proc
{
    using Nano.Ext.Logs;
    using Sync.Common;
    using Sync.Engines.Scan;
    using Sync.Models;
    using System;
    using System.Collections.Generic;

    class Cmm_ScanUpProcesser : ScanProcesser, IScanUpProcesser
    {
        /// <summary>
        /// Scanner supplies sync-path to URI mapping, directory upload and the same-file search
        /// used for rename detection.
        /// </summary>
        UpScanner Scanner { get; }

        public Cmm_ScanUpProcesser(UpScanner us, ScanContext ctx)
            : base(ctx)
        {
            this.Scanner = us;
        }

        /// <summary>
        /// Creates the remote directory for a new local directory and, on success, a node for it.
        /// On failure lni is null, an UpLDirectoryAdd event carrying the error is posted and the
        /// error is returned, with no node created. On success the item is left Ready instead of
        /// Done.
        /// </summary>
        public XResult DealAddDirectory(UpCursor.Item item, out NodeInfo lni)
        {
            var result = XResult.OK;
            var li = item.Info;

            if (this.Ctx.IsOnlyDown())
            {
                lni = null;
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealAddDirectory] 1.a {0} skip", li.FullName);
                return XResult.OK;
            }

            RFileInfo ri;
            var uri = this.Ctx.SyncPathToUri(item.Path);
            result = this.Rfs.CreateDirectory(uri, out ri, li);
            if (item.Failed(result))
            {
                var oi = Opq.CreateEvent(item.Path, OpType.UpLDirectoryAdd, result, 0, 0);
                lni = null;
                this.Opq.Post(oi);
                Log.d("[Up.DealAddDirectory] 1.b {0} mkdir failed: {1}", li.FullName, result);
                return result;
            }

            // Drops any queued operation for this path, such as a failure event posted by an
            // earlier attempt, before the node is recorded.
            Opq.TryRemove(item.Path, true);
            // The node takes the remote attributes returned by CreateDirectory but the local
            // version.
            lni = Ltr.CreateNode(item.Path, ri.Attr, li.Version, 0, 0, "");
            Log.d("[Up.DealAddDirectory] 1.b mkdir {0}", li.FullName);
            item.Status = UpCursor.ItemStatus.Ready;
            return result;
        }

        /// <summary>
        /// Queues an upload for a new local file and records its node at once, before any upload
        /// has run. It always returns OK and marks the item Done.
        /// </summary>
        public XResult DealAddFile(UpCursor.Item item, out NodeInfo lni)
        {
            var li = item.Info;
            if (this.Ctx.IsOnlyDown())
            {
                item.Status = UpCursor.ItemStatus.Done;
                lni = null;
                Log.ad("up.Normal", "[Up.DealAddFile] 2.a {0} ", li.FullName);
                return XResult.OK;
            }

            // A queued remote file delete, or a remote directory delete that left a file, wins
            // over the local file: nothing is uploaded, no node is created and lni stays null.
            if (Opq.IsAnyOp(item.Path, OpType.DownRDirectoryDeleteToFile, OpType.DownRFileDelete))
            {
                lni = null;
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealAddFile] 2.b.1 {0} ", li.FullName);
                return XResult.OK;
            }

            // Passes a null node because there is no prior node to update, unlike DealMergeFile,
            // which passes lni.
            var oi = Opq.CreateUpload(item.Path, li, null);
            lni = Ltr.CreateNode(item.Path, li.Attr, li.Version, 0, 0, "");
            Opq.Post(oi);
            item.Status = UpCursor.ItemStatus.Done;
            Log.d("[Up.DealAddFile] 2.b.2 upload {0} ", li.FullName);
            return XResult.OK;
        }

        /// <summary>
        /// Handles a local directory that already has a node. When the node has no remote version
        /// it uploads the directory through Scanner. Otherwise it only brings the node's local
        /// version up to date. Only the last case leaves the item Ready.
        /// </summary>
        public XResult DealMergeDirectory(UpCursor.Item item, NodeInfo lni)
        {
            var result = XResult.OK;
            var li = item.Info;

            if (this.Ctx.IsOnlyDown())
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeDirectory] 1.1.a {0}", li.FullName);
                return result;
            }

            var oi = Opq.Get(item.Path);
            // When the queue reports the default UpLDirectoryMerge operation for this path, the
            // item is finished with no further work.
            if (Opq.IsDefaultOp(item.Path, OpType.UpLDirectoryMerge, oi))
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeDirectory] 1.1.b.1 {0}", li.FullName);
                return result;
            }

            // RV of zero means no remote version is recorded, so the directory is uploaded;
            // only-up mode is passed through to TryUploadDirectory. Success or failure, the item
            // is Done and the result is returned.
            if (lni.RV == 0)
            {
                result = Scanner.TryUploadDirectory(Ctx, item, li, lni, Ctx.IsOnlyUp());
                if (!result.Succeed())
                {
                    item.Status = UpCursor.ItemStatus.Done;
                    Log.d("[Up.DealMergeDirectory] 1.1.b.2 updir failed {0}=>{1}", li.FullName, result);
                    return result;
                }
                item.Status = UpCursor.ItemStatus.Done;
                Log.d("[Up.DealMergeDirectory] 1.1.b.2 updir {0}", li.FullName);
                return result;
            }

            // Example: lni.LV is 3 and the directory now reports version 5, so the node's local
            // version becomes 5 and no remote call is made.
            if (lni.LV != li.Version)
            {
                this.Ltr.SetLocalVersion(lni, li.Version);
                Log.d("[Up.DealMergeDirectory] 1.1.b.2 {0} : lv not matched, upate it.", li.FullName);
            }
            item.Status = UpCursor.ItemStatus.Ready;
            Log.ad("up.Normal", "[Up.DealAddFile] 2.a {0} ", li.FullName);
            return XResult.OK;
        }

        /// <summary>
        /// Handles a local directory whose node must be turned into a directory. The fix (remove
        /// remote file, create remote directory, convert node) runs only when Opq reports an auto
        /// UpLDirectoryConflict operation. Otherwise the conflict is left queued and the item is
        /// Done. Only a completed fix leaves the item Ready.
        /// </summary>
        public XResult DealMergeDirectoryConflict(UpCursor.Item item, NodeInfo lni)
        {
            var result = XResult.OK;
            var li = item.Info;

            if (this.Ctx.IsOnlyDown())
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeDirectoryConflict] 1.2.a {0}", li.FullName);
                return XResult.OK;
            }

            var oi = Opq.Get(item.Path);
            var uri = this.Scanner.GetUriBySyncPath(item.Path);

            // In only-up mode the queued operation is removed after the remote changes succeed. In
            // two-way mode below it is removed before them.
            if (this.Ctx.IsOnlyUp())
            {
                if (Opq.IsAutoOp(item.Path, OpType.UpLDirectoryConflict, oi))
                {
                    result = this.Rfs.RemoveFile(uri);
                    // A missing remote file counts as removed. Any other failure is written into
                    // the path's event, which is posted again.
                    if (result.Stat != "ERR_FILE_NOT_FOUND" && !result.Succeed())
                    {
                        oi = Opq.UpdateEventStat(item.Path, result);
                        Opq.Post(oi);
                        item.Status = UpCursor.ItemStatus.Done;
                        Log.d("[Up.DealMergeDirectory] 2.2.b.1 rm file failed {0}", li.FullName);
                        return result;
                    }

                    RFileInfo ri;
                    result = this.Rfs.CreateDirectory(uri, out ri, li);
                    if (!result.Succeed())
                    {
                        oi = Opq.UpdateEventStat(item.Path, result);
                        Opq.Post(oi);
                        item.Status = UpCursor.ItemStatus.Done;
                        Log.d("[Up.DealMergeDirectory] 2.2.b.1 mk dir failed {0}", li.FullName);
                        return result;
                    }

                    Ltr.ChangeNodeToDirectory(lni, li);
                    result = Opq.TryRemove(item.Path, true);
                    G.Verify(result);
                    item.Status = UpCursor.ItemStatus.Ready;
                    Log.d("[Up.DealMergeDirectory] 2.2.b.1 rmfile and mkdir {0}", li.FullName);
                    return result;
                }

                // No auto operation yet, so a new conflict event is posted and the remote side is
                // left untouched.
                oi = Opq.CreateEvent(item.Path, OpType.UpLDirectoryConflict, XResult.OK, li, 0);
                Opq.Post(oi);
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeDirectory] 2.2.b.2 {0}", li.FullName);
                return result;
            }

            // Two-way mode runs the same removal and creation steps, but only after clearing the
            // queued operation.
            var isOpOvrd = Opq.IsAutoOp(item.Path, OpType.UpLDirectoryConflict, oi);
            if (isOpOvrd)
            {
                result = Opq.TryRemove(item.Path, true);
                G.Verify(result);

                result = this.Rfs.RemoveFile(uri);
                if (result.Stat != "ERR_FILE_NOT_FOUND" && !result.Succeed())
                {
                    oi = Opq.UpdateEventStat(item.Path, result);
                    Opq.Post(oi);
                    item.Status = UpCursor.ItemStatus.Done;
                    Log.d("[Up.DealMergeDirectory] 2.2.c.1 rm file failed {0}", li.FullName);
                    return result;
                }

                RFileInfo ri;
                result = this.Rfs.CreateDirectory(uri, out ri, li);
                if (!result.Succeed())
                {
                    oi = Opq.UpdateEventStat(item.Path, result);
                    Opq.Post(oi);
                    item.Status = UpCursor.ItemStatus.Done;
                    Log.d("[Up.DealMergeDirectory] 2.2.c.1 mk dir failed {0}", li.FullName);
                    return result;
                }

                Ltr.ChangeNodeToDirectory(lni, li);
                item.Status = UpCursor.ItemStatus.Ready;
                Log.d("[Up.DealMergeDirectory] 2.2.c.1 rmfile and mkdir {0}", li.FullName);
                return result;
            }

            // Without an auto operation the existing event, if any, is posted again; unlike
            // only-up mode, no new event is created.
            if (oi != null)
            {
                Opq.Post(oi);
            }
            item.Status = UpCursor.ItemStatus.Done;
            Log.ad("up.Normal", "[Up.DealMergeDirectory] 2.2.c.2 {0}", li.FullName);
            return result;
        }

        /// <summary>
        /// Handles a local file that already has a node. It acts only when Opq reports an auto
        /// UpLFileMerge operation and the local version differs from lni.LV. The item always ends
        /// Done.
        /// </summary>
        public XResult DealMergeFile(UpCursor.Item item, NodeInfo lni)
        {
            var result = XResult.OK;
            var li = item.Info;

            if (this.Ctx.IsOnlyDown())
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeFile] 2.1.a {0}", li.FullName);
                return result;
            }

            var oi = Opq.Get(item.Path);
            if (!Opq.IsAutoOp(item.Path, OpType.UpLFileMerge, oi))
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeFile] 2.1.b.2 {0}", li.FullName);
                return result;
            }

            if (li.Version == lni.LV)
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeFile] 2.1.b.1.1 {0}", li.FullName);
                return result;
            }

            // If the stor computed from the local file equals the node's stor, only the node is
            // updated and no upload is queued. Otherwise an upload is queued against the existing
            // node.
            var stor = Ctx.CalcStor(li);
            if (stor == lni.Stor)
            {
                Opq.TryRemove(item.Path, true);
                Ltr.UpdateFileNode(lni, li, stor);
                item.Status = UpCursor.ItemStatus.Done;
                Log.d("[Up.DealMergeFile] 2.1.b.1.s {0}", li.FullName);
                return result;
            }

            oi = Opq.CreateUpload(item.Path, li, lni);
            // The node gets the new version but an empty stor while the upload is queued.
            Ltr.UpdateFileNode(lni, li, "");
            Opq.Post(oi);
            item.Status = UpCursor.ItemStatus.Done;
            Log.d("[Up.DealMergeFile] 2.1.b.1.2 {0}", li.FullName);
            return result;
        }

        /// <summary>
        /// Handles a local file whose remote counterpart is a directory. The remote directory is
        /// removed and the file uploaded only under an auto UpLFileConflict operation. In two-way
        /// mode that operation's own status must also be a success. Otherwise a conflict event is
        /// posted only when none is queued for the path. The item always ends Done.
        /// </summary>
        public XResult DealMergeFileConflict(UpCursor.Item item, NodeInfo lni)
        {
            var result = XResult.OK;
            var li = item.Info;

            if (this.Ctx.IsOnlyDown())
            {
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeFileConflict] 2.2.a {0}", li.FullName);
                return result;
            }

            var oi = Opq.Get(item.Path);
            var uri = this.Scanner.GetUriBySyncPath(item.Path);
            if (this.Ctx.IsOnlyUp())
            {
                if (Opq.IsAutoOp(item.Path, OpType.UpLFileConflict, oi))
                {
                    result = this.Rfs.RemoveDirectory(uri);
                    // Unlike file removal above, every failure here, including a missing
                    // directory, is written into the event and posted again.
                    if (!result.Succeed())
                    {
                        oi = Opq.UpdateEventStat(item.Path, result);
                        Opq.Post(oi);
                        item.Status = UpCursor.ItemStatus.Done;
                        Log.d("[Up.DealMergeFileConflict] 2.2.b.1 rm failed {0}", li.FullName);
                        return result;
                    }

                    // Skips queuing a second upload when one for this path and version is already
                    // running. The node becomes a file in both cases.
                    if (!Opq.IsUploading(item.Path, li.Version))
                    {
                        oi = Opq.CreateUpload(item.Path, li, null);
                        Ltr.ChangeNodeToFile(lni, li);
                        Opq.Post(oi);
                        item.Status = UpCursor.ItemStatus.Done;
                        Log.d("[Up.DealMergeFileConflict] 2.2.b.1 upload {0}", li.FullName);
                        return result;
                    }

                    Ltr.ChangeNodeToFile(lni, li);
                    item.Status = UpCursor.ItemStatus.Done;
                    Log.d("[Up.DealMergeFileConflict] 2.2.b.1 {0} skip", li.FullName);
                    return result;
                }

                if (oi == null)
                {
                    oi = Opq.CreateEvent(item.Path, OpType.UpLFileConflict, XResult.OK, li.Version, lni.RV);
                    Opq.Post(oi);
                    Log.d("[Up.DealMergeFileConflict] 2.2.b.2 {0} tip", li.FullName);
                }
                item.Status = UpCursor.ItemStatus.Done;
                Log.ad("up.Normal", "[Up.DealMergeFileConflict] 2.2.b.2 {0} skip", li.FullName);
                return result;
            }

            var isOpOvrd = Opq.IsAutoOp(item.Path, OpType.UpLFileConflict, oi);
            if (isOpOvrd)
            {
                // An auto operation whose recorded status is a failure is left alone; the item is
                // finished with only a log line.
                if (oi.Stat.Succeed())
                {
                    result = Rfs.RemoveDirectory(uri);
                    if (!result.Succeed())
                    {
                        oi = Opq.UpdateEventStat(item.Path, result);
                        Opq.Post(oi);
                        item.Status = UpCursor.ItemStatus.Done;
                        Log.d("[Up.DealMergeFileConflict] 2.2.c.1 rmdir failed {0}", li.FullName);
                        return result;
                    }

                    if (!Opq.IsUploading(item.Path, li.Version))
                    {
                        oi = Opq.CreateUpload(item.Path, li, null);
                        Ltr.ChangeNodeToFile(lni, li);
                        Opq.Post(oi);
                        item.Status = UpCursor.ItemStatus.Done;
                        Log.d("[Up.DealMergeFileConflict] 2.2.c.1 upload {0}", li.FullName);
                        return result;
                    }

                    Ltr.ChangeNodeToFile(lni, li);
                    item.Status = UpCursor.ItemStatus.Done;
                    Log.d("[Up.DealMergeFileConflict] 2.2.c.1 {0} skip", li.FullName);
                    return result;
                }

                item.Status = UpCursor.ItemStatus.Done;
                Log.d("[Up.DealMergeFileConflict] 2.2.c.1 {0} warn: ", li.FullName);
                return result;
            }

            if (oi == null)
            {
                oi = Opq.CreateEvent(item.Path, OpType.UpLFileConflict, XResult.OK, li.Version, lni.RV);
                Opq.Post(oi);
                Log.d("[Up.DealMergeFileConflict] 2.2.c.2 {0} tip", li.FullName);
            }
            item.Status = UpCursor.ItemStatus.Done;
            Log.ad("up.Normal", "[Up.DealMergeFileConflict] 2.2.c.2 {0} skeep", li.FullName);
            return result;
        }

        /// <summary>
        /// Handles a child node under parent that the scan found no local directory for, by
        /// removing the remote directory. It does nothing in only-down or only-up mode. On success
        /// the queued operation and the node are removed. On failure the error is returned and the
        /// node is kept.
        /// </summary>
        public XResult DealDeleteSubDirectory(UpCursor.Item parent, NodeInfo lni, Dictionary<string, LFileInfo> toAdds)
        {
            var item1Lp = XPath.Combine(parent.Path, lni.Name);
            var uri = Scanner.GetUriBySyncPath(item1Lp);

            var result = XResult.OK;
            if (this.Ctx.IsOnlyDown())
                return XResult.OK;

            if (this.Ctx.IsOnlyUp())
                return XResult.OK;

            // Leaves the remote directory in place when a download-side merge, add or conflict
            // operation for this path has failed.
            if (Opq.IsAnyOpFailed(item1Lp, OpType.DownRDirecotryMerge, OpType.DownRDirecotryAdd, OpType.DownRDirectoryConflict))
                return XResult.OK;

            result = Rfs.RemoveDirectory(uri);
            if (result.Succeed())
            {
                Opq.TryRemove(item1Lp, true);
                Ltr.RemoveNode(lni);
                Log.d("[Up.ProcDeleteChildItem] 1.c.2 rmdir {0} ", item1Lp);
            }
            return result;
        }

        /// <summary>
        /// Handles a child file node with no local file in the scan. In only-up mode nothing remote
        /// is deleted, and a warning is logged when the file exists locally after all. In two-way
        /// mode the file may be skipped, renamed on the remote side, or removed there along with
        /// its node.
        /// </summary>
        public XResult DealDeleteSubFile(UpCursor.Item parent, NodeInfo lni, Dictionary<string, LFileInfo> toAdds)
        {
            var item1Lp = XPath.Combine(parent.Path, lni.Name);
            var uri = Scanner.GetUriBySyncPath(item1Lp);
            var result = XResult.OK;

            if (this.Ctx.IsOnlyUp())
            {
                LFileInfo localInfo;
                localInfo = this.Lfs.GetInfo(item1Lp);
                if (localInfo != null)
                {
                    Log.d("[Up.ProcDeleteChildItem] 2.a.1 warn: {0} ", item1Lp);
                    return result;
                }
                return XResult.OK;
            }

            if (this.Ctx.IsOnlyDown())
                return XResult.OK;

            // A file still on its first download has not appeared locally yet, so its absence is
            // not treated as a deletion.
            if (Opq.IsFirstDownloading(item1Lp, lni))
            {
                Log.d("[Up.ProcDeleteChildItem] 2.c.1 downloading skip {0} ", item1Lp);
                return result;
            }

            LFileInfo lfi;
            // The file is looked up again; if it exists locally it is kept and only a warning is
            // logged.
            lfi = this.Lfs.GetInfo(item1Lp);
            if (lfi != null)
            {
                Log.d("[Up.ProcDeleteChildItem] 2.c.1 warn: {0} ", item1Lp);
                return result;
            }

            // Looks among the pending local additions for a file matching this node. Example: node
            // a.txt is gone but a matching b.txt is pending, so remote a.txt is moved to b.txt
            // instead of deleted and uploaded again.
            lfi = Scanner.FindSameFile(this.Ctx, lni, toAdds.Values);
            if (lfi != null)
            {
                var item2Lp = XPath.Combine(parent.Path, lfi.Name);
                var dstUri = Scanner.GetUriBySyncPath(item2Lp);

                RFileInfo ri;
                result = Rfs.MoveFileTo(uri, out ri, dstUri);
                G.Verify(result);

                // The node takes the local version and the remote version, size and stor, and only
                // when MoveNodeTo reports success.
                if (Ltr.MoveNodeTo(lni, item2Lp))
                {
                    Ltr.UpdateFileNode(lni, lfi.Version, ri.Version, ri.Size, ri.Stor, 0);
                }
                Log.d("[Up.ProcDeleteChildItem] 2.c.2 rename {0} => {1} ", item1Lp, item2Lp);
                return result;
            }

            result = Rfs.RemoveFile(uri);
            // A missing remote file counts as removed, so the node is dropped. On any other
            // failure the node is kept and the error returned.
            if (result.Succeed() || result.Stat == "ERR_FILE_NOT_FOUND")
            {
                Ltr.RemoveNode(lni);
                Log.d("[Up.ProcDeleteChildItem] 2.c.3 rmfile {0}", item1Lp);
            }
            else
            {
                G.Verify(result);
                Log.d("[Up.ProcDeleteChildItem] 2.c.3 : {0}, rm file failed: {1}", item1Lp, result);
            }

            return result;
        }
    }
}
