/*
 * Applies a downward scan's findings to local state. For each remote entry the down scanner
 * compares with the local tree, a Deal method picks an action by sync mode (Ctx.IsOnlyDown,
 * Ctx.IsOnlyUp, or neither) and by the local tree node lni and local file info lfi. Lfs changes
 * the disk, Opq receives download operations or events that record failed or unresolved cases, and
 * Ltr keeps tree nodes in step. Add, Check and Merge methods set item.Status, Ready mostly where a
 * local directory exists or was just created. The Delete methods take the parent item and set no
 * status.
 */
using System;
using System.IO;
using Nano.Xapi;
using Nano.Ext.Logs;

using Sync.Common;
using Sync.Database;
using Sync.Models;


namespace Sync.Engines.Proc
{
    using static Sync.Engines.Scan.DownCursor;

    /// <summary>
    /// 通用的下载更新器
    /// </summary>
    class Cmm_ScanDownProcesser : ScanProcesser, Sync.Engines.Scan.IScanDownProcesser
    {
        /// <summary>
        /// Down scanner passed in at construction. In this class it is only asked
        /// IsLDirectoryModified, which selects between the backup and mark paths of
        /// DealMergeFileConflictToDirectory and DealDeleteDirecotry.
        /// </summary>
        public Sync.Engines.Scan.DownScaner Scanner { get; private set; }

        /// <summary>
        /// Keeps the scanner for later modification checks and hands the scan context to the
        /// ScanProcesser base.
        /// </summary>
        public Cmm_ScanDownProcesser(
            Sync.Engines.Scan.DownScaner ds,
            Sync.Engines.Scan.ScanContext ctx) : base(ctx)
        {
            this.Scanner = ds;
        }

        /// <summary>
        /// Handles a remote directory already recorded in the tree. Only download-only mode touches
        /// the disk. It makes sure the local directory exists. If that fails, it posts a
        /// DownRDirecotryMerge event carrying the error, marks the item Done and returns the
        /// failing result. Otherwise it calls Opq.TryRemove for the path and marks the item Ready.
        /// Other modes leave disk and Opq alone and mark the item Done. lni is not used.
        /// </summary>
        public XResult DealCheckDirectory(Item item, NodeInfo lni)
        {
            var r = XResult.OK;
            // as yields null when Info is not an RFileInfo, and the later ri member accesses would
            // then throw NullReferenceException. Every Deal method here relies on the same cast.
            var ri = item.Info as RFileInfo;

            if (Ctx.IsOnlyDown())
            {
                LFileInfo lfi = null;
                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    // Failure is reported as an event, not retried. The item is still finished,
                    // and r, the failing result, is what this path returns.
                    var ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryMerge, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealCheckDirectory] 1.1.1.a {0}, create dir failed: {1}", ri.Uri, r);
                }
                else
                {
                    // r is overwritten, so on success the returned value comes from TryRemove,
                    // which G.Verify checks, rather than from CreateDirectory.
                    r = Opq.TryRemove(item.Path, true);
                    G.Verify(r);
                    item.Status = ItemStatus.Ready;
                    Log.ad("down.Normal", "[down.DealCheckDirectory] 1.1.1.a {0}", item.Path);
                }
            }
            else
			{
                item.Status = ItemStatus.Done;
                Log.ad("down.Normal", "[down.DealCheckDirectory] 1.1.1.b {0}", item.Path);
            }

            return r;
        }

        /// <summary>
        /// Handles a remote file already in the tree. In download-only mode it posts a download
        /// unless Opq already reports one for this path at the same remote version; in that case it
        /// only finishes the item. Before posting, the tree node takes the remote info. Other modes
        /// do nothing. The item always ends Done and the result is always OK.
        /// </summary>
        public XResult DealCheckFile(Item item, NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.IsDownloading(item.Path, ri.Version))
                {
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealCheckFile] 1.2.1.a {0} downloading", ri.Uri);
                }
                else
                {
                    var ope = Opq.CreateDownload(item.Path, ri, null);

                    Ltr.UpdateFileNode(lni, ri, true);
                    Opq.Post(ope);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealCheckFile] 1.2.1.a {0} download", ri.Uri);
                }
            }
            else
            {
                item.Status = ItemStatus.Done;
                Log.ad("down.Normal", "[down.DealCheckFile] 1.2.b {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Decides only the item status for a directory matched on both sides: Ready in
        /// download-only mode, Done otherwise. Nothing is posted, no disk call is made, and lfi is
        /// left as passed in.
        /// </summary>
        public XResult DealCheckDirectoryMerge(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            if (Ctx.IsOnlyDown())
            {
                item.Status = ItemStatus.Ready;
                Log.ad("down.Normal", "[down.DealCheckDirectoryMerge] 2.1.1.1.a {0}", ri.Uri);
            }
            else
            {
                item.Status = ItemStatus.Done;
                Log.ad("down.Normal", "[down.DealCheckDirectoryMerge] 2.1.1.1.b {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Handles a remote directory whose local counterpart is a file. Status starts as Done, so
        /// every path that does not reach the success step stays Done. In download-only mode with
        /// backup allowed, the local file is backed up first and the directory created second. A
        /// failure at either step posts a DownRDirecotryAddToFile event and returns OK, not the
        /// error. Other modes only log.
        /// </summary>
        public XResult DealCheckDirectoryConflict(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            item.Status = ItemStatus.Done;

            if (Ctx.IsOnlyDown())
            {
                OpInfo ope = null;
                if (Opq.CanBackupLfi(item.Path, OpType.DownRDirecotryAddToFile))
                {
                    r = Lfs.BackupFile(lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealAddDirectoryToFile] 2.1.1.2.a.1 {0}, bakup file failed: {1}", ri.Uri, r);
                        return XResult.OK;
                    }

                    // Only after a successful backup is the directory created at the same path. On
                    // success the ref lfi holds the new directory's info, which the caller sees
                    // after return.
                    r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealAddDirectoryToFile] 2.1.1.2.a.1 {0}, create dir failed: {1}", ri.Uri, r);
                        return XResult.OK;
                    }

                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealAddDirectoryToFile] 2.1.1.2.a.1 {0}", ri.Uri);
                }
                else
                {
                    // Backup refused: the conflict is posted as an event, and the tree node is
                    // refreshed from the local file info lfi rather than from the remote info.
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                    Opq.Post(ope);

                    Ltr.UpdateFileNode(lni, lfi, "");
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealCheckDirectoryConflict] 2.1.2.a.2 {0}", ri.Uri);
				}
            }
            else
			{
                Log.ad("down.Normal", "[down.DealCheckDirectoryConflict] 2.1.2.b {0}", ri.Uri);
			}

            return r;
        }

        /// <summary>
        /// Handles a remote file whose node exists and whose local file is present. In
        /// download-only mode a download is posted only when lni.LV differs from lfi.Version. For
        /// example, LV 4 against local version 6 posts one, while 6 against 6 just finishes the
        /// item. Other modes only finish the item. The result is always OK.
        /// </summary>
        public XResult DealCheckFileMerge(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            if (Ctx.IsOnlyDown())
            {
                if (lni.LV != lfi.Version)
                {
                    // Same guard as in DealCheckFile: a download Opq reports for this path and
                    // remote version is not posted twice.
                    if (Opq.IsDownloading(item.Path, ri.Version))
                    {
                        item.Status = ItemStatus.Done;
                    }
                    else
                    {
                        var ope = Opq.CreateDownload(item.Path, ri, null);

                        Ltr.UpdateFileNode(lni, ri, true);
                        Opq.Post(ope);
                        item.Status = ItemStatus.Done;
                    }
                }
                else
                {
                    item.Status = ItemStatus.Done;
                    Log.ad("down.Normal", "[down.DealCheckFileMerge] 2.2.1.1.a.2 {0}", ri.Uri);
                }
            }
            else
			{
                item.Status = ItemStatus.Done;
                Log.ad("down.Normal", "[down.DealCheckFileMerge] 2.2.1.1.b {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Takes no action in any mode. The item is finished and OK returned, leaving node, disk
        /// and Opq unchanged.
        /// </summary>
        public XResult DealCheckFileConflict(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            item.Status = ItemStatus.Done;

            Log.ad("down.Normal", "[down.DealCheckFileConflict] 2.2.1.2 {0}", ri.Uri);

            return r;
        }

        /// <summary>
        /// Handles a remote directory with no local node. In upload-only mode it posts a
        /// DownRDirecotryAdd event and records a node without creating anything on disk. Otherwise
        /// it creates the local directory. On failure it posts the event, records the node, marks
        /// the item Done and returns the error. On success it records the node and marks the item
        /// Ready. Every path assigns a new node to lni.
        /// </summary>
        public XResult DealAddDirectory(Item item, out NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            LFileInfo lfi = null;
            OpInfo ope = null;

            if (Ctx.IsOnlyUp())
			{
                ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAdd, r, ri, 0);
                Opq.Post(ope);

                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, 0, "");
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddDirectory] 1.1.a {0}", ri.Uri);
			}
            else
			{
                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAdd, r, ri, 0);
                    Opq.Post(ope);

                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, 0, "");
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddDirectory] 1.1.b {0} create dir failed {1}", ri.Uri, r);
                }
                else
                {
                    // After a successful creation the node gets 0 in the argument where the other
                    // branches pass ri.Version.
                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, 0, 0, "");
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealAddDirectory] 1.1.b {0}", ri.Uri);
				}
            }

            return r;
        }

        /// <summary>
        /// Handles a remote file with no local node. Both branches record a node with the remote
        /// attributes, version, size and Stor value. Upload-only posts a DownRFileAdd event where
        /// the other modes post a download. The item always ends Done with OK.
        /// </summary>
        public XResult DealAddFile(Item item, out NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;
            
            if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileAdd, r, ri, 0);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);

                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddFile] 1.2.a {0}", ri.Uri);
            }
            else
			{
                ope = Opq.CreateDownload(item.Path, ri, null);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddFile] 1.2.b {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Remote directory added where a local directory already exists. There is no mode check
        /// and no disk or Opq work, just a new node with version 0 and status Ready. lfi is left as
        /// passed in.
        /// </summary>
        public XResult DealAddDirectoryToDirecotry(Item item, out NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            lni = Ltr.CreateNode(item.Path, ri.Attr, 0, 0, 0, "");
            item.Status = ItemStatus.Ready;
            Log.d("[down.DealAddDirectoryToDirecotry] 2.1.1 {0}", ri.Uri);

            return r;
        }

        /// <summary>
        /// Handles a remote directory arriving where a local file sits, in three mode branches.
        /// Download-only tries to replace the file: back it up, then create the directory. If
        /// either step fails it posts a DownRDirecotryAddToFile event and returns OK; when backup
        /// is refused it posts the event at once. Upload-only posts the event. Otherwise
        /// CanRemoveRfi decides whether the event is posted. Every path assigns lni.
        /// </summary>
        public XResult DealAddDirectoryToFile(Item item, out NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                // CanBackupLfi is asked with the operation type as well as the path.
                if (Opq.CanBackupLfi(item.Path, OpType.DownRDirecotryAddToFile))
                {
                    r = Lfs.BackupFile(lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                        lni = Ltr.CreateNode(item.Path, ri.Attr, 0, 0, 0, "");
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealAddDirectoryToFile] 2.1.2.a.1 {0}, bakup file failed: {1}", ri.Uri, r);
                        return XResult.OK;
                    }

                    r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                        lni = Ltr.CreateNode(item.Path, ri.Attr, 0, 0, 0, "");
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealAddDirectoryToFile] 2.1.2.a.1 {0}, create dir failed: {1}", ri.Uri, r);
                        return XResult.OK;
                    }

                    // Nodes made on the backup path use version 0, while the mark-only branches
                    // below record ri.Version.
                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, 0, 0, "");
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealAddDirectoryToFile] 2.1.2.a.1 {0}", ri.Uri);
                }
                else
                {
                    // Backup refused: the local file stays, and a node with the remote version is
                    // recorded.
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                    Opq.Post(ope);

                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, 0, "");
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddDirectoryToFile] 2.1.2.a.2 {0}", ri.Uri);
                }
            }
            else if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                Opq.Post(ope);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, 0, "");
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddDirectoryToFile] 2.1.2.b {0}", ri.Uri);
            }
            else
            {
                // Neither one-way mode: when CanRemoveRfi allows it, the event is created but not
                // posted; otherwise it is posted. Both branches record a node with the remote
                // version.
                if (Opq.CanRemoveRfi(item.Path, OpType.DownRDirecotryAddToFile))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, 0, "");
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddDirectoryToFile] 2.1.2.c.1 {0}", ri.Uri);
				}
                else
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryAddToFile, r, ri, 0);
                    Opq.Post(ope);
                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, 0, "");
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddDirectoryToFile] 2.1.2.c.2 {0}", ri.Uri);
				}
            }

            return r;
        }

        /// <summary>
        /// Handles a remote file arriving where a local file exists without a node. In
        /// download-only mode, an allowed backup leads to a posted download; otherwise a
        /// DownRFileAddToFile event is posted. Upload-only records the node without posting. The
        /// default mode posts a download. Each path records a node with the remote metadata and
        /// ends Done with OK.
        /// </summary>
        public XResult DealAddFileToFile(Item item, out NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(item.Path, OpType.DownRFileAddToFile))
                {
                    // The download is created with null local info here, unlike the merge handlers
                    // below that pass lfi when the local file matches its node.
                    ope = Opq.CreateDownload(item.Path, ri, null);
                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);

                    Opq.Post(ope);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddFileToFile] 2.2.1.a.1 {0}", ri.Uri);
                }
                else
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToFile, r, ri, 0);
                    Opq.Post(ope);
                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddFileToFile] 2.2.1.a.2 {0}, mark down file to file, {1}", ri.Uri, r);
                }
            }
            else if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToFile, r, ri, 0);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddFileToFile] 2.2.1.b {0}", ri.Uri);
            }
            else
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToFile, r, ri, 0);
                ope = Opq.CreateDownload(item.Path, ri, null);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddFileToFile] 2.2.1.c {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Handles a remote file arriving where a local directory exists. Only download-only mode
        /// with backup allowed changes the disk. BackupDirectory runs with no node, and the
        /// download is posted only if it succeeds. A backup failure posts a DownRFileAddToDirecotry
        /// event and returns OK. Every other path posts that event. A node with the remote metadata
        /// is recorded in all paths.
        /// </summary>
        public XResult DealAddFileToDirectory(Item item, out NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(item.Path, OpType.DownRFileAddToDirecotry))
                {
                    // The null second argument is where later handlers pass the tree node; this
                    // method has no node in hand until it creates one.
                    r = Lfs.BackupDirectory(lfi, null);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToDirecotry, r, ri, 0);
                        Opq.Post(ope);

                        lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealAddFileToDirectory] 2.2.2.a.1 {0}, backup file failed, {1}", ri.Uri, r);
                        return XResult.OK;
                    }

                    ope = Opq.CreateDownload(item.Path, ri, null);
                    Opq.Post(ope);

                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddFileToDirectory] 2.2.2.a.1 download {0}", ri.Uri);
                }
                else
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToDirecotry, r, ri, 0);
                    Opq.Post(ope);

                    lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealAddFileToDirectory] 2.2.2.a.2 {0}", ri.Uri);
                }
            }
            else if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToDirecotry, r, ri, 0);
                Opq.Post(ope);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddFileToDirectory] 2.2.2.b {0}", ri.Uri);
            }
            else
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileAddToDirecotry, r, ri, 0);
                Opq.Post(ope);
                lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealAddFileToDirectory] 2.2.2.c {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Handles a changed remote directory that already has a node, returning from each mode
        /// branch. Download-only behaves like DealCheckDirectory. Upload-only calls Ltr.RemoveChild
        /// on the node and posts a DownRDirecotryMerge event. The default mode first asks Opq
        /// whether an earlier merge, add or conflict operation on this path failed, and chooses
        /// between a retry and a normal update.
        /// </summary>
        public XResult DealMergeDirectory(Item item, NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            LFileInfo lfi = null;

            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                // Same steps and outcomes as the download-only branch of DealCheckDirectory.
                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryMerge, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectory] 1.1.1.a {0}, create dir failed: {1}", ri.Uri, r);
                }
                else
                {
                    r = Opq.TryRemove(item.Path, true);
                    G.Verify(r);
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeDirectory] 1.1.1.a {0}", item.Path);
                }

                return r;
            }

            if (Ctx.IsOnlyUp())
            {
                Ltr.RemoveChild(lni);

                ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryMerge, r, ri, 0);
                Opq.Post(ope);

                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeDirectory] 1.1.1.b {0}", ri.Uri);

                return r;
            }

            // Retry path: any failed operation of the three listed types for this path leads to
            // RemoveChild on the node and a fresh CreateDirectory. Success calls Opq.TryRemove for
            // the path and marks the item Ready. Failure posts the event and returns the error.
            if (Opq.IsAnyOpFailed(
                    item.Path,
                    OpType.DownRDirecotryMerge,
                    OpType.DownRDirecotryAdd,
                    OpType.DownRDirectoryConflict))
            {
                Ltr.RemoveChild(lni);
                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryMerge, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectory] 1.1.1.c.1 {0}, create dir failed: {1}", ri.Uri, r);
                }
                else
                {
                    r = Opq.TryRemove(item.Path, true);
                    G.Verify(r);
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeDirectory] 1.1.1.c.1 {0}, create dir: {1}", ri.Uri, r);
				}

                return r;
            }
            else
			{
                // In this branch the event is posted only when the creation fails, and the node is
                // updated only after a successful creation.
                ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryMerge, r, ri, 0);

                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirecotryMerge, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectory] 1.1.1.c.2 {0}, create dir failed: {1}", ri.Uri, r);
                    return r;
                }

                // The node is refreshed from the lfi just produced by CreateDirectory, so it
                // reflects the directory as it now exists on disk.
                Ltr.UpdateFileNode(lni, lfi, "");
                item.Status = ItemStatus.Ready;
                Log.d("[down.DealMergeDirectory] 1.1.1.c.2 {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Handles a remote directory whose node is converted to a directory node in every path.
        /// Download-only and the default mode act the same. They call Opq.TryRemove for the path
        /// before creating the directory and convert the node whether or not creation succeeds. On
        /// failure they post a DownRDirectoryConflict event and return OK. Upload-only posts the
        /// event and converts the node without touching the disk.
        /// </summary>
        public XResult DealMergeDirectoryConflict(Item item, NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                // Opq.TryRemove runs before CreateDirectory here, whereas DealMergeDirectory calls
                // it only after a successful creation.
                r = Opq.TryRemove(item.Path, true);
                G.Verify(r);

                LFileInfo lfi;
                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflict, r, ri, 0);
                    Opq.Post(ope);

                    // The node is converted to a directory even when creation failed.
                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflict] 1.1.2.a {0}, create dir failed, {1}", ri.Uri, r);

                    return XResult.OK;
				}
                else
                {
                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeDirectoryConflict] 1.1.2.a create dir {0}", ri.Uri);
                }

                return r;
            }
            else
            if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflict, r, ri, 0);
                Opq.Post(ope);

                Ltr.ChangeNodeToDirectory(lni, ri);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeDirectoryConflict] 1.1.2.b mark {0}", ri.Uri);
            }
            else
            {
                r = Opq.TryRemove(item.Path, true);
                G.Verify(r);

                LFileInfo lfi;
                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflict, r, ri, 0);
                    Opq.Post(ope);

                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflict] 1.1.2.c {0}, create dir failed, {1}", ri.Uri, r);

                    return XResult.OK;
                }
                else
                {
                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeDirectoryConflict] 1.1.2.c create dir {0}", ri.Uri);
                }
            }

            return r;
        }

        /// <summary>
        /// Handles a changed remote file with a node. Download-only posts a download and calls
        /// ClearDownloadedFileNode. Upload-only creates, without posting, a DownRFileMerge event
        /// and updates the node with the remote info. The default mode posts a download and updates
        /// the node. The two default branches split on IsFirstDownloading but run the same calls
        /// and differ only in their log tag. The item always ends Done with OK.
        /// </summary>
        public XResult DealMergeFile(Item item, NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope;

            if (Ctx.IsOnlyDown())
            {
                ope = Opq.CreateDownload(item.Path, ri, null);
                Ltr.ClearDownloadedFileNode(lni, ri);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFile] 1.2.1.a {0}", ri.Uri);
            }
            else if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileMerge, r, ri, 0);
                Ltr.UpdateFileNode(lni, ri, true);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFile] 1.2.1.b {0}", ri.Uri);
            }
            else if (Opq.IsFirstDownloading(item.Path, lni))
            {
                ope = Opq.CreateDownload(item.Path, ri, null);
                Ltr.UpdateFileNode(lni, ri, true);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFile] 1.2.1.c.1 download {0}", ri.Uri);
			}
            else
            {
                ope = Opq.CreateDownload(item.Path, ri, null);
                Ltr.UpdateFileNode(lni, ri, true);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFile] 1.2.1.c.2 mark {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Handles a remote file whose node is converted to a file node in every mode.
        /// Download-only and the default mode post a download; upload-only posts a
        /// DownRFileConflict event instead. The item always ends Done with OK.
        /// </summary>
        public XResult DealMergeFileConflict(Item item, NodeInfo lni)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                ope = Opq.CreateDownload(item.Path, ri, null);

                Ltr.ChangeNodeToFile(lni, ri);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;

                Log.d("[down.DealMergeFileConflict] 1.2.2.a download {0}", ri.Uri);
            }
            else if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflict, r, ri, 0);

                Opq.Post(ope);
                Ltr.ChangeNodeToFile(lni, ri);
                item.Status = ItemStatus.Done;

                Log.d("[down.DealMergeFileConflict] 1.2.2.b mark {0}", ri.Uri);
            }
            else
            {
                ope = Opq.CreateDownload(item.Path, ri, null);

                Ltr.ChangeNodeToFile(lni, ri);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;

                Log.d("[down.DealMergeFileConflict] 1.2.2.c mark {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Directory on both sides and in the tree: Opq.TryRemove is called for the path and the
        /// item marked Ready. Unlike the other TryRemove calls, its result is neither verified nor
        /// returned, so OK is returned.
        /// </summary>
        public XResult DealMergeDirectoryToDirectory(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            Opq.TryRemove(item.Path, true);
            item.Status = ItemStatus.Ready;
            Log.ad("down.Normal", "[down.DealMergeDirectoryToDirectory] 2.1.1.1 mark {0}", ri.Uri);

            return r;
        }

        /// <summary>
        /// Handles a remote directory whose node exists but whose local counterpart is a file.
        /// Download-only with backup allowed calls RemoveChild on the node, backs up the file, then
        /// creates the directory. Either failure posts a DownRDirectoryMergeToFile event carrying
        /// lfi.Version and returns OK. When backup is refused, the event is posted. The other modes
        /// call RemoveChild and create the event without posting it, ending Done.
        /// </summary>
        public XResult DealMergeDirectoryToFile(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(item.Path, OpType.DownRDirectoryMergeToFile))
                {
                    // RemoveChild runs before the backup, so a backup failure returns after
                    // RemoveChild has already taken effect.
                    Ltr.RemoveChild(lni);
                    r = Lfs.BackupFile(lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryMergeToFile, r, ri, lfi.Version);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealMergeDirectoryToFile] 2.1.1.2.a.1 {0}, backup file failed.", ri.Uri, r);
                        return XResult.OK;
                    }

                    r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryMergeToFile, r, ri, lfi.Version);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealMergeDirectoryToFile] 2.1.1.2.a.2 {0}, create directory failed.", ri.Uri, r);
                        return XResult.OK;
                    }

                    // Both steps succeeded: the ref lfi now describes the new directory, and the
                    // item is Ready.
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeDirectoryToFile] 2.1.1.2.a.2 create dir {0}", ri.Uri);
                    return r;
                }
                else
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryMergeToFile, r, ri, lfi.Version);
                    Opq.Post(ope);
                    Ltr.RemoveChild(lni);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryToFile] 2.1.1.2.a.2 mark {0}", ri.Uri);
                    return r;
				}
            }

            // only up
            if (Ctx.IsOnlyUp())
            {
                // Both non-download-only branches are identical apart from the log tag.
                Ltr.RemoveChild(lni);
                ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryMergeToFile, r, ri, lfi.Version);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeDirectoryToFile] 2.1.1.2.b mark {0}", ri.Uri);
            }
            else
            {
                Ltr.RemoveChild(lni);
                ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryMergeToFile, r, ri, lfi.Version);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeDirectoryToFile] 2.1.1.2.c mark {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Converts the node to a directory after a verified Opq.TryRemove for the path. There is
        /// no disk call and no mode check, and the returned value is TryRemove's result.
        /// </summary>
        public XResult DealMergeDirectoryConflictToDirectory(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            r = Opq.TryRemove(item.Path, true);
            G.Verify(r);

            Ltr.ChangeNodeToDirectory(lni, ri);
            item.Status = ItemStatus.Ready;
            Log.d("[down.DealMergeDirectoryConflictToDirectory] 2.1.2.1 {0}", ri.Uri);

            return r;
        }

        /// <summary>
        /// Handles a remote directory whose local counterpart is a file; most paths convert the
        /// node to a directory. The key test is lni.LV against lfi.Version: equal means the local
        /// file still has the version the node recorded. Backup or create failures here return the
        /// failing result, whereas DealMergeDirectoryToFile returns OK for the same failures. Mark
        /// paths use the CreateEvent overload taking lni.LV and lni.RV instead of the remote info.
        /// </summary>
        public XResult DealMergeDirectoryConflictToFile(Item item, NodeInfo lni, ref LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
				// Example: LV 5 with local version 8 takes this changed branch. LV 8 with local
				// version 8 goes to the unchanged path below, which backs up without asking
				// CanBackupLfi.
				if (lni.LV != lfi.Version)
				{
                    // local changed
                    if (Opq.CanBackupLfi(item.Path, OpType.DownRDirectoryConflictToFile))
                    {
                        r = Lfs.BackupFile(lfi);

                        if (item.Failed(r))
                        {
                            ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, ri, lfi.Version);
                            Opq.Post(ope);

                            item.Status = ItemStatus.Done;
                            Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.1.1 {0}, rm file failed: {1}", ri.Uri, r);
                            return r;
                        }

                        r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                        if (item.Failed(r))
                        {
                            ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, ri, lfi.Version);
                            Opq.Post(ope);

                            item.Status = ItemStatus.Done;
                            Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.1.1 {0}, create dir failed: {1}", ri.Uri, r);
                            return r;
                        }

                        // Opq.TryRemove is called only in download-only mode, after both disk
                        // steps succeed. The default-mode success path below converts the node
                        // without this step.
                        r = Opq.TryRemove(item.Path, true);
                        G.Verify(r);
                        Ltr.ChangeNodeToDirectory(lni, ri);
                        item.Status = ItemStatus.Ready;
                        Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.1.1 bk file and create dir {0}", ri.Uri);
                        return r;
                    }

                    // mark conflict
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, lni.LV, lni.RV);
                    Opq.Post(ope);

                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.1.2 {0} mark: {1}", ri.Uri, r);
                    return r;
				}

                // no changed
                r = Lfs.BackupFile(lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.2 {0}, bk file failed: {1}", ri.Uri, r);
                    return r;
                }

                r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.2 {0}, create dir failed: {1}", ri.Uri, r);
                    return r;
                }

                r = Opq.TryRemove(item.Path, true);
                G.Verify(r);
                Ltr.ChangeNodeToDirectory(lni, ri);
                item.Status = ItemStatus.Ready;
                Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.a.2 bk file and create dir {0}", ri.Uri);
                return r;
            }

            if (Ctx.IsOnlyUp())
            {
                // Upload-only never touches the disk. An upload Opq reports for the current local
                // version leaves just the node conversion. Otherwise an event with the node
                // versions is created but not posted.
                if (Opq.IsUploading(item.Path, lfi.Version))
                {
                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.b.1 uploading {0}", ri.Uri);
                    return r;
                }

                ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, lni.LV, lni.RV);
                Ltr.ChangeNodeToDirectory(lni, ri);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.b.2-3 mark {0}", ri.Uri);
                return r;
            }

            // default

            if (Opq.CanBackupLfi(item.Path, OpType.DownRDirectoryConflictToFile))
            {
                // uploading
                if (Opq.IsUploading(item.Path, lfi.Version))
                {
                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.c.1.1 uploading {0}", ri.Uri);
                    return r;
                }

                if (lni.LV == lfi.Version)
                {
                    r = Lfs.BackupFile(lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, ri, 0);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.c.1.2 {0}, rm file failed, {1}", ri.Uri, r);
                        return r;
                    }

                    r = Lfs.CreateDirectory(item.Path, ri, out lfi);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, ri, 0);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.c.1.2 {0}, mkdir failed, {1}", ri.Uri, r);
                        return r;
                    }

                    Ltr.ChangeNodeToDirectory(lni, ri);
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.c.1.2 rmfile and mkdir {0}", ri.Uri);
                    return r;
                }

                ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, lni.LV, lni.RV);
                Opq.Post(ope);

                Ltr.ChangeNodeToDirectory(lni, ri);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.c.1.3 mark {0}", ri.Uri);
                return r;
            }

            // Backup refused: the conflict is posted with the node's versions, and the node still
            // becomes a directory.
            ope = Opq.CreateEvent(item.Path, OpType.DownRDirectoryConflictToFile, r, lni.LV, lni.RV);
            Opq.Post(ope);

            Ltr.ChangeNodeToDirectory(lni, ri);
            item.Status = ItemStatus.Done;
            Log.d("[down.DealMergeDirectoryConflictToFile] 2.1.2.1.c.2 mark {0}", ri.Uri);

            return r;
        }

        /// <summary>
        /// Handles a remote file whose node exists but whose local counterpart is a directory; lfi
        /// is taken by value here. Download-only with backup allowed backs up the directory with
        /// the node, then posts a download given lfi, calls ClearDownloadedFileNode and marks the
        /// item Ready. This is the one file download here that ends Ready. A backup failure returns
        /// the error. All other paths create a DownRFileMergeToDirectory event and update the node
        /// from the remote info.
        /// </summary>
        public XResult DealMergeFileToDirecotry(Item item, NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(item.Path, OpType.DownRFileMergeToDirectory))
                {
                    r = Lfs.BackupDirectory(lfi, lni);

                    if (item.Failed(r))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToDirectory, r, ri, 0);
                        Opq.Post(ope);
                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealMergeFileToDirecotry] 2.2.1.1.a.1 bkdir failed: {0} => {1}", ri.Uri, r);
                        return r;
                    }

                    ope = Opq.CreateDownload(item.Path, ri, lfi);
                    Ltr.ClearDownloadedFileNode(lni, ri);
                    Opq.Post(ope);
                    item.Status = ItemStatus.Ready;
                    Log.d("[down.DealMergeFileToDirecotry] 2.2.1.1.a.1 bkdir and download {0}", ri.Uri);

                    return r;
                }

                // Backup refused: the event is posted and the node updated from the remote info,
                // with no disk change.
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToDirectory, r, ri, 0);
                Opq.Post(ope);
                Ltr.UpdateFileNode(lni, ri, true);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToDirecotry] 2.2.1.1.a.2 mark {0}", ri.Uri);

                return r;
            }

            // Upload-only creates the event without posting it and updates the node.
            if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToDirectory, r, ri, 0);
                Ltr.UpdateFileNode(lni, ri, true);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToDirecotry] 2.2.1.1.b mark {0}", ri.Uri);

                return r;
            }

            // Default mode: both branches update the node and end Done. The event is posted only
            // when backup is refused.
            if (Opq.CanBackupLfi(item.Path, OpType.DownRFileMergeToDirectory))
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToDirectory, r, ri, 0);
                Ltr.UpdateFileNode(lni, ri, true);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToDirecotry] 2.2.1.1.c.1 mark {0}", ri.Uri);
            }
            else
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToDirectory, r, ri, 0);
                Opq.Post(ope);
                Ltr.UpdateFileNode(lni, ri, true);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToDirecotry] 2.2.1.1.c.2 mark {0}", ri.Uri);
            }

            return r;
        }

        /// <summary>
        /// Handles a remote file with a node and a local file. UpdateFileNode is called with false
        /// here, where DealCheckFile, DealMergeFile and DealMergeFileToDirecotry pass true.
        /// Download-only and the default mode can skip a download already running for the remote
        /// version. They pass lfi to CreateDownload only when the local file matches the node.
        /// Upload-only only creates events and updates the node.
        /// </summary>
        public XResult DealMergeFileToFile(Item item, NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.IsDownloading(item.Path, ri.Version))
                {
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeFileToFile] 2.2.1.2 downloading skip => {0}", ri.Uri);
                    return r;
                }

                if (Opq.CanBackupLfi(item.Path, OpType.DownRFileMergeToFile))
                {
                    // lfi goes to the download when the local version matches the node or the node
                    // records local version 0. For example, LV 0 with any local version passes
                    // lfi, while LV 3 with local version 5 passes null.
                    if (lni.LV == lfi.Version || lni.LV == 0)
                    {
                        ope = Opq.CreateDownload(item.Path, ri, lfi);
                        Ltr.UpdateFileNode(lni, ri, false);
                        Opq.Post(ope);

                        item.Status = ItemStatus.Done;
                        Log.d("[down.DealMergeFileToFile] 2.2.1.2.a.1.1 download {0} => {1}", ope.Op, ri.Uri);
                        return r;
                    }

                    ope = Opq.CreateDownload(item.Path, ri, null);
                    Ltr.UpdateFileNode(lni, ri, false);
                    Opq.Post(ope);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeFileToFile] 2.2.1.2.a.1.1 download {0} => {1}", ope.Op, ri.Uri);
                    return r;
				}

                // This CreateEvent overload reports through its bool return whether an event came
                // out. The post and node update happen only then, while the item is finished
                // either way.
                if (Opq.CreateEvent(item.Path, OpType.DownRFileMergeToFile, out ope, r, lni.LV, lni.RV))
                {
                    Opq.Post(ope);
                    Ltr.UpdateFileNode(lni, ri, false);
                    Log.d("[down.DealMergeFileToFile] 2.2.1.2.a.2 {0}, mark {1} => {2}", ri.Uri, ope.Op, r);
                }
				item.Status = ItemStatus.Done;
                return r;
            }

            if (Ctx.IsOnlyUp())
            {
                // In upload-only mode, LV differing from RV and CanBackupLfi only change the
                // logging. Every branch creates an event with the node versions, updates the node
                // and ends Done.
                if (lni.LV != lni.RV)
                {
                    if (Opq.CanBackupLfi(item.Path, OpType.DownRFileMergeToFile))
                    {
                        ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToFile, r, lni.LV, lni.RV);
                        Ltr.UpdateFileNode(lni, ri, false);
                        item.Status = ItemStatus.Done;
                        return r;
                    }

                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToFile, r, lni.LV, lni.RV);
                    Ltr.UpdateFileNode(lni, ri, false);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeFileToFile] 2.2.1.2.b.1.2 mark {0}", ri.Uri);
                    return r;
				}

                ope = Opq.CreateEvent(item.Path, OpType.DownRFileMergeToFile, r, lni.LV, lni.RV);
                Ltr.UpdateFileNode(lni, ri, false);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToFile] 2.2.1.2.b.2 mark {0}", ri.Uri);

                return r;
            }


            // Default mode: an upload of the current local version wins, so only the node is
            // updated and no download is posted.
            if (Opq.IsUploading(item.Path, lfi.Version))
            {
                Ltr.UpdateFileNode(lni, ri, false);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToFile] 2.2.1.2.c.1 uploading {0}", ri.Uri);
                return XResult.OK;
            }

            // Local file matches the node, so the download is given lfi.
            if (lni.LV == lfi.Version)
            {
                ope = Opq.CreateDownload(item.Path, ri, lfi);
                Ltr.UpdateFileNode(lni, ri, false);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToFile] 2.2.1.2.c.2 download {0}", ri.Uri);
                return XResult.OK;
            }

            // Local file changed: a running download of the same remote version is left alone;
            // otherwise a download without local info is posted.
            if (Opq.IsDownloading(item.Path, ri.Version))
            {
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileToFile] 1.2.1.a {0} downloading", ri.Uri);
                return r;
            }

            ope = Opq.CreateDownload(item.Path, ri, null);
            Ltr.UpdateFileNode(lni, ri, false);
            Opq.Post(ope);
            item.Status = ItemStatus.Done;
            Log.d("[down.DealMergeFileToFile] 2.2.1.2.c.2 download {0}", ri.Uri);

            return r;
        }

        /// <summary>
        /// Handles a remote file whose local counterpart is a directory, with lni passed by ref.
        /// Download-only backs up the directory, asking CanBackupLfi only when it is modified, and
        /// then downloads, or else marks the conflict. Upload-only, and a modified directory in the
        /// default mode, mark the conflict, posting only when CanRemoveRfi refuses. An unmodified
        /// directory in the default mode is removed and replaced by a fresh node.
        /// </summary>
        public XResult DealMergeFileConflictToDirectory(Item item, ref NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK; 
            var ri = item.Info as RFileInfo;
            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                // The scanner decides, from Ctx, lfi and lni, whether the local directory counts
                // as modified.
                if (Scanner.IsLDirectoryModified(Ctx, lfi, lni))
                {
                    if (Opq.CanBackupLfi(item.Path, OpType.DownRFileConflictToDirectory))
                    {
                        r = Lfs.BackupDirectory(lfi, lni);

                        if (item.Failed(r))
                        {
                            ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                            Opq.Post(ope);

                            item.Status = ItemStatus.Done;
                            Log.d("[down.DealMergeFileConflictToDirectory] 2.2.2.1.a.1.1 bkdir failed {0}:{1}", ri.Uri, r);
                            return r;
						}

                        ope = Opq.CreateDownload(item.Path, ri, null);
                        Ltr.ChangeNodeToFile(lni, ri);
                        Opq.Post(ope);
                        item.Status = ItemStatus.Done;

                        Log.d("[down.DealMergeFileConflictToDirectory] 2.2.2.1.a.1.1 download {0}", ri.Uri);
                        return r;
					}

                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                    Opq.Post(ope);
                    Ltr.ChangeNodeToFile(lni, ri);
                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeFileConflictToDirectory] 2.2.2.1.a.1.2 mark {0} ", ri.Uri);
                    return r;
				}

                // no changed
                r = Lfs.BackupDirectory(lfi, lni);

                if (item.Failed(r))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeFileConflictToDirectory] 2.2.2.1.a.2 bkdir failed {0}:{1}", ri.Uri, r);
                    return r;
                }

                ope = Opq.CreateDownload(item.Path, ri, null);
                Ltr.ChangeNodeToFile(lni, ri);
                Opq.Post(ope);
                item.Status = ItemStatus.Done;

                Log.d("[down.DealMergeFileConflictToDirectory] 2.2.2.1.a.2 download {0}", ri.Uri);
                return r;
            }

            // Upload-only: when CanRemoveRfi allows it, the event is created but not posted; when
            // refused, it is posted. The node becomes a file node either way.
            if (Ctx.IsOnlyUp())
            {
                if (Opq.CanRemoveRfi(item.Path, OpType.DownRFileConflictToDirectory))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                    Ltr.ChangeNodeToFile(lni, ri);
                    item.Status = ItemStatus.Done;

                    Log.d("[down.DealMergeFileConflictToDirectory]  2.2.2.1.b.1 mark {0}", ri.Uri);
                    return r;
				}

                ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                Opq.Post(ope);
                Ltr.ChangeNodeToFile(lni, ri);
                item.Status = ItemStatus.Done;

                Log.d("[down.DealMergeFileConflictToDirectory]  2.2.2.1.b.2 mark {0}", ri.Uri);
                return r;
            }

            if (Scanner.IsLDirectoryModified(Ctx, lfi, lni))
            {
                if (Opq.CanRemoveRfi(item.Path, OpType.DownRFileConflictToDirectory))
                {
                    ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                    Ltr.ChangeNodeToFile(lni, ri);
                    item.Status = ItemStatus.Done;

                    Log.d("[down.DealMergeFileConflictToDirectory]  2.2.2.1.c.1.1 mark {0}", ri.Uri);
                    return r;
                }

                ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                Opq.Post(ope);
                Ltr.ChangeNodeToFile(lni, ri);
                item.Status = ItemStatus.Done;

                Log.d("[down.DealMergeFileConflictToDirectory]  2.2.2.1.c.1.2 mark {0}", ri.Uri);
                return r;
            }

            // The only path that deletes the local directory outright. On failure the event is
            // posted, the error returned and the node left as is.
            r = Lfs.TryRemoveDirectory(lfi, lni);

            if (item.Failed(r))
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToDirectory, r, ri, 0);
                Opq.Post(ope);

                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileConflictToDirectory]  2.2.2.1.c.2 {0}, rm dir failed, {1}", ri.Uri, r);
                return r;
            }

            ope = Opq.CreateDownload(item.Path, ri, null);
            // A new node replaces the caller's lni through the ref parameter, instead of
            // converting the old node as the other paths do.
            lni = Ltr.CreateNode(item.Path, ri.Attr, 0, ri.Version, ri.Size, ri.Stor);

            Opq.Post(ope);
            item.Status = ItemStatus.Done;

            Log.d("[down.DealMergeFileConflictToDirectory]  2.2.2.1.c.2 {0}", ri.Uri);
            return XResult.OK;
        }

        /// <summary>
        /// Handles a remote file whose node becomes a file node in every path; lni is taken by ref
        /// but not reassigned. Download-only with backup allowed posts a download given lfi;
        /// otherwise it posts a DownRFileConflictToFile event. The other modes create that event
        /// without posting it. Every path ends Done and returns OK.
        /// </summary>
        public XResult DealMergeFileConflictToFile(Item item, ref NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            var ri = item.Info as RFileInfo;

            OpInfo ope = null;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(item.Path, OpType.DownRFileConflictToFile))
                {
                    ope = Opq.CreateDownload(item.Path, ri, lfi);
                    Ltr.ChangeNodeToFile(lni, ri);
                    Opq.Post(ope);

                    item.Status = ItemStatus.Done;
                    Log.d("[down.DealMergeFileConflictToFile] 2.2.2.2.a.1  download {0}", ri.Uri);
                    return XResult.OK;
				}
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToFile, r, ri, 0);
                Opq.Post(ope);
                Ltr.ChangeNodeToFile(lni, ri);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileConflictToFile] 2.2.2.2.a.2 mark {0}", ri.Uri);
                return XResult.OK;
            }

            if (Ctx.IsOnlyUp())
            {
                ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToFile, r, ri, 0);
                Ltr.ChangeNodeToFile(lni, ri);
                item.Status = ItemStatus.Done;
                Log.d("[down.DealMergeFileConflictToFile] 2.2.2.2.b {0}, bk file failed, {1}", ri.Uri, r);
                return XResult.OK;
            }

            ope = Opq.CreateEvent(item.Path, OpType.DownRFileConflictToFile, r, ri, 0);
            Ltr.ChangeNodeToFile(lni, ri);
            item.Status = ItemStatus.Done;
            Log.d("[down.DealMergeFileConflictToFile] 2.2.2.2.c mark {0}", ri.Uri);
            return XResult.OK;
        }

        /// <summary>
        /// Drops the tree node of a child the remote side no longer has, without touching the disk.
        /// pi is the parent item, and Opq.TryRemove is called on the child's path before the node
        /// is removed. Always returns OK.
        /// </summary>
        public XResult DealDeleteItem(Item pi, NodeInfo lni)
        {
            // XPath.FullPath joins the parent's path with the child node's name. Every Delete
            // handler builds the child path this way.
            string full = XPath.FullPath(pi.Path, lni.Name);
            Opq.TryRemove(full, true);
            Ltr.RemoveNode(lni);
            Log.d("[down.DealDeleteItem] 1 rmlni {0}", full);

            return XResult.OK;
        }

        /// <summary>
        /// Handles a remote deletion of a child directory that still exists locally; the parent
        /// item's status is never set. When a backup or removal fails, the node is kept, and a
        /// DownRDirectoryDelete event carrying the local version is posted. On success the node is
        /// removed. Paths that call CleanDirectory also keep the node. fu, built from the parent's
        /// Uri and the child name, appears only in logs.
        /// </summary>
        public XResult DealDeleteDirecotry(Item pi, NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            string full = XPath.FullPath(pi.Path, lni.Name);

            var ri = pi.Info as RFileInfo;
            var fu = ri.Uri.Full(lni.Name);
            OpInfo ope;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDelete))
                {
                    // BackupDirectoryWithNoChanged is the backup used for deletions. On failure
                    // the node stays and the error is returned.
                    r = Lfs.BackupDirectoryWithNoChanged(lfi, lni);

                    if (!r.Succeed())
                    {
                        ope = Opq.CreateEvent(full, OpType.DownRDirectoryDelete, r, lfi.Version, 0);
                        Opq.Post(ope);
                        Log.d("[down.DealDeleteDirecotry] 2.1.1.a.1.1 bkdir failed: {0}", fu);
                        return r;
                    }

                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteDirecotry] 2.1.1.a.1.1 bkdir : {0}", fu);

                    return r;
                }

                // Backup refused in download-only mode: the event is posted only if CreateEvent
                // produces one. The node is removed in both cases, and the directory stays on
                // disk.
                if (Opq.CreateEvent(full, OpType.DownRDirectoryDelete, out ope, XResult.OK, lfi.Version, 0))
                {
                    Opq.Post(ope);
                    Log.d("[down.DealDeleteDirecotry] 2.1.1.a.2 mark and cllni {0}", full);
                }

                Ltr.RemoveNode(lni);

                return r;
            }

            // Upload-only handles modified and unmodified directories identically. When backup is
            // refused, it posts the event and calls CleanDirectory while keeping the node; when
            // allowed, it only removes the node.
            if (Ctx.IsOnlyUp())
            {
                if (Scanner.IsLDirectoryModified(Ctx, lfi, lni))
                {
                    // cannt bk
                    if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDelete) == false)
                    {
                        ope = Opq.CreateEvent(full, OpType.DownRDirectoryDelete, XResult.OK, lfi.Version, 0);
                        Opq.Post(ope);
                        Lfs.CleanDirectory(lfi, lni);
                        Log.d("[down.DealDeleteDirecotry] 2.1.1.b.1.2 mark {0}", full);
                        return r;
                    }

                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteDirecotry] 2.1.1.b.1.1 mark {0}", fu);

                    return r;
                }

                // cannt bk
                if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDelete) == false)
                {
                    ope = Opq.CreateEvent(full, OpType.DownRDirectoryDelete, XResult.OK, lfi.Version, 0);
                    Opq.Post(ope);
                    Lfs.CleanDirectory(lfi, lni);
                    Log.d("[down.DealDeleteDirecotry] 2.1.1.b.1.2 mark {0}", full);
                    return r;
                }

                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteDirecotry] 2.1.1.b.1.1 mark {0}", fu);

                return XResult.OK;
            }

            // Default mode: a modified directory is backed up if allowed, or cleaned after a
            // posted event. An unmodified one goes through TryRemoveDirectory below.
            if (Scanner.IsLDirectoryModified(Ctx, lfi, lni))
            {
                if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDelete))
                {
                    r = Lfs.BackupDirectoryWithNoChanged(lfi, lni);

                    if (r.Succeed() == false)
                    {
                        ope = Opq.CreateEvent(full, OpType.DownRDirectoryDelete, r, lfi.Version, 0);
                        Opq.Post(ope);
                        Log.d("[down.DealDeleteDirecotry] 2.1.1.c.1.1 bkdir failed {0}", full);
                        return r;
                    }

                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteDirecotry] 2.1.1.c.1.1 bkdir {0}", full);
                    return r;
				}

                ope = Opq.CreateEvent(full, OpType.DownRDirectoryDelete, XResult.OK, lfi.Version, 0);
                Opq.Post(ope);
                Lfs.CleanDirectory(lfi, lni);
                Log.d("[down.DealDeleteDirecotry] 2.1.1.c.1.2 mark {0}", full);
                return r;
            }

            // Unmodified directory in default mode: removed through TryRemoveDirectory, with the
            // node removed only on success.
            r = Lfs.TryRemoveDirectory(lfi, lni);

            if (r.Succeed() == false)
            {
                ope = Opq.CreateEvent(full, OpType.DownRDirectoryDelete, r, lfi.Version, 0);
                Opq.Post(ope);
                Log.d("[down.DealDeleteDirecotry] 2.1.1.c.2 rmdir failed {0}", full);
                return r;
            }

            Ltr.RemoveNode(lni);
            Log.d("[down.DealDeleteDirecotry] 2.1.1.c.2 rmdir {0}", full);

            return r;
        }

        /// <summary>
        /// Handles a remote directory deletion where the local entry is a file, backed up with
        /// BackupFile. Only download-only with backup allowed touches the disk; its failure keeps
        /// the node and returns the error. In download-only mode with backup refused, the node is
        /// removed only if CreateEvent produced an event. All other outcomes remove the node and
        /// return OK.
        /// </summary>
        public XResult DealDeleteDirecotryConflict(Item pi, NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            string full = XPath.FullPath(pi.Path, lni.Name);

            var ri = pi.Info as RFileInfo;
            var fu = ri.Uri.Full(lni.Name);

            OpInfo ope;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDeleteToFile))
                {
                    r = Lfs.BackupFile(lfi);

                    if (r.Succeed() == false)
                    {
                        ope = Opq.CreateEvent(full, OpType.DownRDirectoryDeleteToFile, r, lfi.Version, 0);
                        Opq.Post(ope);
                        Log.d("[down.DealDeleteDirecotryConflict] 2.1.2.a.1 bkfile failed {0} => {1}", full, r);
                        return r;
                    }

                    Ltr.RemoveNode(lni);

                    return XResult.OK;
                }
				
                if (Opq.CreateEvent(full, OpType.DownRDirectoryDeleteToFile, out ope, r, lfi.Version, 0))
                {
                    Opq.Post(ope);
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteDirecotryConflict] 2.1.2.a.2 mark {0}", full);
				}

                return XResult.OK;
            }

            // Upload-only: with backup allowed only the node goes; otherwise a
            // DownRDirectoryDeleteToFile event is posted first.
            if (Ctx.IsOnlyUp())
            {
                if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDeleteToFile))
                {
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteDirecotryConflict] 2.1.2.b.1 mark {0}", full);
                    return XResult.OK;
				}

                ope = Opq.CreateEvent(full, OpType.DownRDirectoryDeleteToFile, r, lfi.Version, 0);
                Opq.Post(ope);

                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteDirecotryConflict] 2.1.2.b.2 mark {0}", full);

                return XResult.OK;
            }

            // Default mode: with backup allowed only the node goes; otherwise a
            // DownRDirectoryDeleteToFile event is created and the node removed.
            if (Opq.CanBackupLfi(full, OpType.DownRDirectoryDeleteToFile))
            {
                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteDirecotryConflict] 2.1.2.c.1 mark {0}", full);
                return XResult.OK;
            }

            ope = Opq.CreateEvent(full, OpType.DownRDirectoryDeleteToFile, r, lfi.Version, 0);

            Ltr.RemoveNode(lni);
            Log.d("[down.DealDeleteDirecotryConflict] 2.1.2.c.2 mark {0}", full);

            return XResult.OK;
        }

        /// <summary>
        /// Handles a remote deletion of a file still present locally. Download-only always posts a
        /// DownRFileDelete event and removes the node. Upload-only and the default mode skip
        /// entirely while Opq reports an upload for the path, leaving the node. A local file whose
        /// version differs from lni.LV is never deleted here. In those two modes only the node
        /// goes, with a posted event when backup is refused.
        /// </summary>
        public XResult DealDeleteFile(Item pi, NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            string full = XPath.FullPath(pi.Path, lni.Name);

            var ri = pi.Info as RFileInfo;
            var fu = ri.Uri.Full(lni.Name);

            OpInfo ope;

            if (Ctx.IsOnlyDown())
            {
                // not downloading
                if (Opq.IsDownloading(full) == false && lni.LV != lfi.Version)
                {
                    ope = Opq.CreateEvent(full, OpType.DownRFileDelete, r, lfi.Version, 0);
                    Opq.Post(ope);
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteFile] 2.2.1.a.1.2 mark {0}", full);
                    return r;
                }

                ope = Opq.CreateEvent(full, OpType.DownRFileDelete, r, lfi.Version, 0);
                Opq.Post(ope);

                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteFile] 2.2.1.a.2 mark {0}", full);

                return XResult.OK;
            }

            if (Ctx.IsOnlyUp())
            {
                // A running upload for the path stops all handling: no event and no node change.
                if (Opq.IsUploading(full))
                {
                    Log.d("[down.DealDeleteFile] 2.2.1.b.1 uploading skip : {0}", full);
                    return r;
                }

                if (lni.LV != lfi.Version)
                {
                    if (Opq.CanBackupLfi(full , OpType.DownRFileDelete))
                    {
                        Ltr.RemoveNode(lni);
                        Log.d("[down.DealDeleteFile] 2.2.1.b.2.1 auto mark {0}", full);
                        return r;
                    }

                    ope = Opq.CreateEvent(full, OpType.DownRFileDelete, r, lfi.Version, 0);
                    Opq.Post(ope);
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteFile] 2.2.1.b.2.2 mark changed {0}", full);
                    return XResult.OK;
                }

                // no changed
                if (Opq.CanBackupLfi(full, OpType.DownRFileDelete))
                {
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteFile] 2.2.1.b.3.1 auto mark {0}", full);
                    return r;
				}

                ope = Opq.CreateEvent(full, OpType.DownRFileDelete, r, lfi.Version, 0);
                Opq.Post(ope);
                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteFile] 2.2.1.b.3 mark no change {0}", full);

                return XResult.OK;
            }

            // default

            if (Opq.IsUploading(full))
            {
                Log.d("[down.DealDeleteFile] 2.2.1.c.1 downloading skip: {0}", full);
                return r;
            }

            // Local file changed since the node recorded it: the file is kept and only the node is
            // removed, with a posted event when backup is refused.
            if (lfi.Version != lni.LV)
            {
                if (Opq.CanBackupLfi(full, OpType.DownRFileDelete))
                {
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteFile] 2.2.1.c.2.1 bkfile {0}", full);
                    return r;
                }

                ope = Opq.CreateEvent(full, OpType.DownRFileDelete, r, lfi.Version, 0);
                Opq.Post(ope);

                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteFile] 2.2.1.c.2.2 mark {0}", full);

                return XResult.OK;
            }

            // Default mode with lfi.Version equal to lni.LV is the only case that deletes the
            // file, through RemoveFileWithBackUp. Failure keeps the node and returns the error.
            r = Lfs.RemoveFileWithBackUp(lfi);

            if (r.Succeed() == false)
            {
                ope = Opq.CreateEvent(full, OpType.DownRFileDelete, r, lfi.Version, 0);
                Opq.Post(ope);

                Log.d("[down.DealDeleteFile] 2.2.1.c.3 rm file failed {0}", full);
                return r;
            }

            Ltr.RemoveNode(lni);
            Log.d("[down.DealDeleteFile] 2.2.1.c.3 rm file {0}", full);

            return XResult.OK;
        }

        /// <summary>
        /// Handles a remote file deletion where the local entry is a directory. Download-only with
        /// backup allowed backs it up with the node and removes the node; on failure it keeps the
        /// node and returns the error. When backup is refused in any mode, a
        /// DownRFileDeleteConflict event is posted, and the one-argument ChangeNodeToDirectory
        /// converts the node. With backup allowed, upload-only and the default mode only remove the
        /// node.
        /// </summary>
        public XResult DealDeleteFileConflict(Item pi, NodeInfo lni, LFileInfo lfi)
        {
            var r = XResult.OK;
            string full = XPath.FullPath(pi.Path, lni.Name);

            var ri = pi.Info as RFileInfo;
            var fu = ri.Uri.Full(lni.Name);

            OpInfo ope;

            if (Ctx.IsOnlyDown())
            {
                if (Opq.CanBackupLfi(full, OpType.DownRFileDeleteConflict))
                {
                    r = Lfs.BackupDirectory(lfi, lni);

                    if (r.Succeed() == false)
                    {
                        ope = Opq.CreateEvent(full, OpType.DownRFileDeleteConflict, r, lfi.Version, 0);
                        Log.d("[down.DealDeleteFileConflict] 2.2.2.a.1 auto bkdir failed {0}", full);
                        Opq.Post(ope);
                        return r;
                    }

                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteFileConflict] 2.2.2.a.1 auto bkdir: {0}", full);

                    return r;
                }

                // mark
                ope = Opq.CreateEvent(full, OpType.DownRFileDeleteConflict, r, lfi.Version, 0);
                Opq.Post(ope);

                Ltr.ChangeNodeToDirectory(lni);
                Log.d("[down.DealDeleteFileConflict] 2.2.2.a.2 mark {0}", full);
                return XResult.OK;
            }

            // Upload-only and the default mode share the same logic: an allowed backup removes the
            // node, and a refused backup posts the event and converts the node.
            if (Ctx.IsOnlyUp())
            {
                if (Opq.CanBackupLfi(full, OpType.DownRFileDeleteConflict))
                {
                    Ltr.RemoveNode(lni);
                    Log.d("[down.DealDeleteFileConflict] 2.2.2.b.1 auto mark {0}", full);
                    return r;
                }
                // mark
                ope = Opq.CreateEvent(full, OpType.DownRFileDeleteConflict, r, lfi.Version, 0);
                Opq.Post(ope);

                Ltr.ChangeNodeToDirectory(lni);
                Log.d("[down.DealDeleteFileConflict] 2.2.2.b.2 mark {0}", full);
                return XResult.OK;
            }

            // default

            if (Opq.CanBackupLfi(full, OpType.DownRFileDeleteConflict))
            {
                Ltr.RemoveNode(lni);
                Log.d("[down.DealDeleteFileConflict] 2.2.2.c.1 rmlni {0}", full);
                return r;
            }

            ope = Opq.CreateEvent(full, OpType.DownRFileDeleteConflict, r, lfi.Version, 0);
            Opq.Post(ope);
            Ltr.ChangeNodeToDirectory(lni);
            Log.d("[down.DealDeleteFileConflict] 2.2.2.c.2 mark {0}", full);

            return XResult.OK;
        }
	}
}
