/*
 * Implements the shared local file operations for sync on top of a few path-level primitives that
 * subclasses supply: open, exists, select, remove by path, and create or find a directory. This
 * class wraps those primitives with XResult codes, with records written through Ctx.CreateRecord,
 * and with matching updates to the Ctx.Engine.Ltr node tree. TryRemoveDirectory and
 * BackupDirectoryWithNoChanged walk the local directory and the Ltr tree side by side on an
 * explicit stack. A directory present both on disk and in Ltr is seen twice: first to push its
 * children and drop unmatched Ltr nodes, then to delete it once it is empty. TryRemoveDirectory
 * aborts on the first difference between disk and Ltr, while the backup walk leaves differing
 * entries in place and keeps going.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Nano.Ext.Logs;
using Nano.Ext.Error;
using Nano.Ext.Core;
using Sync.Common;
using Sync.Models;


namespace Sync.Engines.Impls
{
    public abstract class AbstructLfs : ILfs
    {
        /// <summary>
        /// All sync-path conversion, record writing and access to Ltr go through this context.
        /// </summary>
        public SyncContext Ctx { get; protected set; }


        public AbstructLfs(SyncContext ctx)
        {
            this.Ctx = ctx;
        }


        /// <summary>
        /// Pairs a local entry with its Ltr node on the removal and backup stacks. Scaned is set
        /// once the entry's children have been pushed, so the next time it reaches the top it is
        /// finalized instead of being listed again.
        /// </summary>
        private class DeleteStackItem
        {
            public readonly LFileInfo FI;
            public readonly NodeInfo NI;
            public bool Scaned;


            public DeleteStackItem(NodeInfo ni, LFileInfo fi, bool scaned = false)
            {
                this.FI = fi;
                this.NI = ni;
                this.Scaned = scaned;
            }
        }


        public abstract Stream OpenFile(LFileInfo lfi);


        public abstract bool Exists(LFileInfo lfi);


        public LFileInfo GetInfo(string syncPath)
        {
            return this.FindByPath(syncPath);
        }
        
        public abstract IEnumerable<LFileInfo> Select(LFileInfo lfi, Predicate<LFileInfo> pred);


        /// <summary>
        /// EnableDirectory supplies the directory's info, and the DownLDirectoryCreated record is
        /// written only after that succeeds. On any exception, lfi is null and the exception comes
        /// back as the result, so callers must check the result before using lfi. The rfi argument
        /// is read for logging in every path, including the catch blocks.
        /// </summary>
        public XResult CreateDirectory(string syncPath, RFileInfo rfi, out LFileInfo lfi)
        {
            try
            {
                lfi = this.EnableDirectory(syncPath);

                Ctx.CreateRecord(syncPath, OpType.DownLDirectoryCreated, XResult.OK);
                Log.d("[Lfs.CreateDirectory] {0} : {1}", rfi.Uri, lfi.FullName);

                return XResult.OK;

            }
            catch (XError e)
            {
                lfi = null;
                Log.d("[Lfs.CreateDirectory] {0} ", rfi.Uri);
                return XResult.Parse(e);
            }
            catch (Exception e)
            {
                lfi = null;
                Log.d("[Lfs.CreateDirectory] {0} ", rfi.Uri);
                return XResult.Parse(e);
            }
        }


        /// <summary>
        /// Walks the Ltr subtree under lni, pairing each node with its sync path through LtrSelect.
        /// A node whose path no longer resolves through GetInfo is removed and the callback returns
        /// false. A node that still exists has its remote info cleared and returns true. For
        /// example, with children "a" on disk and "b" gone, "a" is cleaned and "b" is removed.
        /// </summary>
        public void CleanDirectory(LFileInfo lfi, NodeInfo lni)
        {
            // The full name is turned into a sync path so that child paths built by LtrSelect take
            // the same form FindByPath expects.
            var p = Ctx.GetSyncPath(lfi.FullName);
            var t = Tuple.Create(p, lni);

            var ltr = Ctx.Engine.Ltr;

            XTree.ProcessNode(t, this.LtrSelect, 
                (parent, c) => {
                    var ni = c.Item2;
                    var fi = this.GetInfo(c.Item1);
                    if ( fi == null)
                    {
                        ltr.RemoveNode(ni);
                        Log.d("[Lfs.CleanDirectory] remove {0} ", c.Item1);
                        return false;
                    }
                    else
                    {
                        ltr.CleanRemoteInfo(ni);
                        Log.d("[Lfs.CleanDirectory] clean rv {0} ", c.Item1);
                        return true;
                    }
                }
                );
        }


        /// <summary>
        /// Walks the local tree with Select and a null predicate, unlike List, which passes
        /// Ctx.FilterLfi. Files are moved out through BackupFile and subdirectories go through
        /// RemoveDirectory. The DownLDirectoryBackuped record is written only when
        /// XTree.ProcessNode returns true.
        /// </summary>
        public XResult BackupDirectory(LFileInfo lfi, NodeInfo lni)
        {
            var res = XTree.ProcessNode(lfi, (p) => this.Select(p, null), (p, c) =>
            {
                if (c.IsDirectory())
                {
                    // This call uses the protected string overload, so it writes no
                    // DownLDirectoryDeleted record and makes no Ltr change.
                    return this.RemoveDirectory(c.FullName).Succeed();
                }
                else
                {
                    return this.BackupFile(c).Succeed();
                }
            });

            if (res)
            {
                var p = Ctx.GetSyncPath(lfi.FullName);
                Ctx.CreateRecord(p, OpType.DownLDirectoryBackuped, XResult.OK);
                return XResult.OK;
            }
            else
                return new XResult("LERR_DS_BACKUP_FAILED", L.Get("Lfs.BackupDirectory Failed."));
        }


        /// <summary>
        /// Deletes a directory depth-first, using the stack described above. Work already done
        /// stays done when it stops with an error partway.
        /// </summary>
        public XResult TryRemoveDirectory(LFileInfo lfi, NodeInfo lni)
        {
            var res = XResult.OK;

            var ltr = Ctx.Engine.Ltr;

            Stack<DeleteStackItem> stack = new Stack<DeleteStackItem>();
            stack.Push(new DeleteStackItem(lni, lfi));

            Log.d("[Lfs.RemoveDirectory] Start: {0} ", lfi.FullName);

            while (stack.Count > 0)
            {
                // Peek rather than Pop keeps a directory on the stack, so it comes back after the
                // children pushed above it have been handled.
                var item = stack.Peek();
                var ni = item.NI;
                var fi = item.FI;

                // An entry already gone from disk only needs its Ltr node dropped.
                if (!this.Exists(fi))
                {
                    ltr.RemoveNode(ni);
                    Log.d("[Lfs.RemoveDirectory] not exists dir: {0} ", fi.FullName);
                    stack.Pop();
                    continue;
                }

                // This is the second visit, and the entry is deleted only if nothing is listed
                // under it. Otherwise the entry and its node stay, and it is popped.
                if (item.Scaned)
                {
                    var fl = this.List(fi);
                    // Emptiness is judged through List, which applies Ctx.FilterLfi, so entries
                    // the filter drops are not counted.
                    if (fl.Count() == 0)
                    {
                        if (fi.IsDirectory())
                        {
                            res = this.RemoveDirectory(fi);
                            if (!res.Succeed())
                                return res;
                        }
                        else
                        {
                            res = this.RemoveFile(fi);
                            if (!res.Succeed())
                                return res;
                        }
                        ltr.RemoveNode(ni);
                        Log.d("[Lfs.RemoveDirectory] remove dir: {0} ", fi.FullName);
                            
                    }
                    Log.d("[Lfs.RemoveDirectory] skip dir: {0} ", fi.FullName);
                    stack.Pop();
                    continue;
                }

                // A file is deleted only when Ltr also holds a file and its Version equals the
                // node's LV. For example, 5 and 5 removes both file and node, while 6 against 5
                // returns LERR_LFS_DIRECOTRY_MODIFIED and stops the whole walk.
                if (!fi.IsDirectory())
                {
                    if (ni.IsDirectory())
                    {
                        Log.d("[Lfs.RemoveDirectory] skip dir conflict type: {0} ", fi.FullName);
                        return new XResult("LERR_LFS_DIRECOTRY_MODIFIED");
                    }
                    
                    if (fi.Version == ni.LV)
                    {
                        res = this.RemoveFile(fi);
                        if (!res.Succeed())
                            return res;

                        ltr.RemoveNode(ni);
                        stack.Pop();
                        Log.d("[Lfs.RemoveDirectory] remove file: {0} ", fi.FullName);
                    }
                    else
                    {
                        Log.d("[Lfs.RemoveDirectory] skip file, dirty: {0} ", fi.FullName);
                        return new XResult("LERR_LFS_DIRECOTRY_MODIFIED");
                    } 


                    continue;
                }


                // A local directory whose node is a file counts as modified.
                if (!ni.IsDirectory())
                {
                    Log.d("[Lfs.RemoveDirectory] skip dir: {0}, ltr is file ", fi.FullName);
                    return new XResult("LERR_LFS_DIRECOTRY_MODIFIED");
                }


                // Collects the listed child names so that Ltr children with no local counterpart
                // can be dropped below. Dictionary.Add throws if Select yields the same name
                // twice, and this method does not catch that.
                Dictionary<string, LFileInfo> refkeys = new Dictionary<string, LFileInfo>();


                var ul = this.List(fi);


                foreach (var cLI in ul)
                {
                    refkeys.Add(cLI.Name, cLI);

                    // A local child unknown to Ltr ends the walk. Children pushed before it in
                    // this loop are never processed.
                    var cNI = ltr.GetChild(ni, cLI.Name);
                    if (cNI == null)
                    {
                        //not found, skip delete
                        Log.d("[Lfs.RemoveDirectory] dirty file/dir found: {0}", cLI.FullName);
                        return new XResult("LERR_LFS_DIRECOTRY_MODIFIED");
                    }
                    else
                    {
                        stack.Push(new DeleteStackItem(cNI, cLI));
                    }
                }


                // Ltr children missing from the listing, or hidden by the filter, are removed now
                // and never pushed.
                var lunl = ltr.List(ni);
                foreach (var cNI in lunl)
                {
                    if (!refkeys.ContainsKey(cNI.Name))
                    {
                        Log.d("[down.RemoveDirectory] unref ltr: {0}", cNI.Name);
                        ltr.RemoveNode(cNI);
                    }
                }

                // The children now sit above this item, so its finalizing visit runs after them.
                item.Scaned = true;
            }

            return res;
        }
        




        /// <summary>
        /// Copies the file out through Ctx.BackupFile before deleting it, so the copy is taken
        /// while the content still exists. RemoveFile writes DownLFileRemoved, and
        /// DownLFileBackuped follows it. Only XError becomes a result here; other exceptions reach
        /// the caller.
        /// </summary>
        public XResult BackupFile(LFileInfo lfi)
        {
            try
            {
                G.Assert(!lfi.IsDirectory());

                var p = Ctx.GetSyncPath(lfi.FullName);
                
                Ctx.BackupFile(p);
                var res = this.RemoveFile(lfi);
                if (!res.Succeed())
                    return res;
                Ctx.CreateRecord(p, OpType.DownLFileBackuped, XResult.OK);

                return XResult.OK;
            }
            catch (XError e)
            {
                return XResult.Parse(e);
            }
        }


        /// <summary>
        /// Wraps the path-level removal. The DownLFileRemoved record is written only after the
        /// removal steps complete. An XError becomes its parsed result, and any other exception
        /// becomes LERR_LFS_DELETE_ITEM_FAILED.
        /// </summary>
        public XResult RemoveFile(LFileInfo lfi)
        {   
            try
            {
                var res = this.RemoveFile(lfi.FullName);
                G.Verify(res);
                Ctx.CreateRecord(Ctx.GetSyncPath(lfi.FullName), OpType.DownLFileRemoved, XResult.OK);
                Log.d("[Lfs.RemoveFile] {0} ", lfi.FullName);
                return XResult.OK;
            }
            catch (XError e)
            {
                Log.e(e, "[Lfs.RemoveFile] Failed: {0} ", lfi.FullName);
                return XResult.Parse(e);
            }
            catch (Exception e)
            {
                Log.e(e, "[Lfs.RemoveFile] Failed: {0} ", lfi.FullName);
                return new XResult("LERR_LFS_DELETE_ITEM_FAILED", "");
            }
        }
        


        /// <summary>
        /// Works like RemoveFile(LFileInfo) above, but writes DownLDirectoryDeleted.
        /// </summary>
        public XResult RemoveDirectory(LFileInfo lfi)
        {
            try
            {
                var res = this.RemoveDirectory(lfi.FullName);
                G.Verify(res);

                Ctx.CreateRecord(Ctx.GetSyncPath(lfi.FullName), OpType.DownLDirectoryDeleted, XResult.OK);

                Log.d("[Lfs.RemoveFile] {0} ", lfi.FullName);

                return XResult.OK;
            }
            catch (XError e)
            {
                Log.e(e, "[Lfs.RemoveFile] Failed: {0} ", lfi.FullName);
                return XResult.Parse(e);
            }
            catch (Exception e)
            {
                Log.e(e, "[Lfs.RemoveFile] Failed: {0} ", lfi.FullName);
                return new XResult("LERR_LFS_DELETE_ITEM_FAILED", "");
            }
        }


        /// <summary>
        /// Both stack walks list through this method, so entries rejected by Ctx.FilterLfi are
        /// invisible to them.
        /// </summary>
        public IEnumerable<LFileInfo> List(LFileInfo lfi)
        {
            return this.Select(lfi, this.Ctx.FilterLfi);
        }


        /// <summary>
        /// This is the child selector for CleanDirectory and yields lazily. For a parent ("docs",
        /// node) with a child named "a.txt", it yields (XPath.Combine("docs", "a.txt"), child).
        /// </summary>
        IEnumerable<Tuple<string, NodeInfo>> LtrSelect(Tuple<string, NodeInfo> p)
        {
            var p2 = p.Item1;
            var l = this.Ctx.Engine.Ltr.List(p.Item2);
            foreach (var n in l)
            {
                var path = XPath.Combine(p2, n.Name);
                var t = Tuple.Create(path, n);
                yield return t;
            }
        }


        /// <summary>
        /// These path-level primitives write no records and touch no Ltr nodes; the LFileInfo
        /// wrappers above add both.
        /// </summary>
        protected abstract XResult RemoveFile(string fullPath);
        protected abstract XResult RemoveDirectory(string fullPath);


        protected abstract LFileInfo EnableDirectory(string syncPath);
        /// <summary>
        /// CleanDirectory treats a null result from this method, reached through GetInfo, as a
        /// missing local item.
        /// </summary>
        protected abstract LFileInfo FindByPath(string syncPath);

        /// <summary>
        /// Behaves like BackupFile but writes no DownLFileBackuped record, only the removal record
        /// from RemoveFile.
        /// </summary>
        public XResult RemoveFileWithBackUp(LFileInfo lfi)
        {
            try
            {
                G.Assert(!lfi.IsDirectory());

                var p = Ctx.GetSyncPath(lfi.FullName);

                Ctx.BackupFile(p);
                var res = this.RemoveFile(lfi);
                if (!res.Succeed())
                    return res;

                return XResult.OK;
            }
            catch (XError e)
            {
                return XResult.Parse(e);
            }
        }

        /// <summary>
        /// Runs the same two-visit stack walk as TryRemoveDirectory, but every mismatch is popped
        /// and left on disk instead of ending the walk. Matching files are backed up and removed,
        /// and a directory is removed only if it is empty after its children are handled.
        /// </summary>
        public XResult BackupDirectoryWithNoChanged(LFileInfo lfi, NodeInfo lni)
        {
            var res = XResult.OK;

            var ltr = Ctx.Engine.Ltr;

            Stack<DeleteStackItem> stack = new Stack<DeleteStackItem>();
            stack.Push(new DeleteStackItem(lni, lfi));

            Log.d("[Lfs.BackupDirectoryWithNoChanged] Start: {0} ", lfi.FullName);

            while (stack.Count > 0)
            {
                var item = stack.Peek();
                var ni = item.NI;
                var fi = item.FI;

                if (!this.Exists(fi))
                {
                    ltr.RemoveNode(ni);
                    Log.d("[Lfs.BackupDirectoryWithNoChanged] not exists dir: {0} ", fi.FullName);
                    stack.Pop();
                    continue;
                }

                if (item.Scaned)
                {
                    var fl = this.List(fi);
                    if (fl.Count() == 0)
                    {
                        if (fi.IsDirectory())
                        {
                            res = this.RemoveDirectory(fi);
                            if (!res.Succeed())
                                return res;

                            ltr.RemoveNode(ni);

                            Log.d("[Lfs.BackupDirectoryWithNoChanged] remove dir: {0} ", fi.FullName);
                        }
                        else
                        {
                            // A non-directory on this path is backed up only when its Version
                            // equals the node's LV and its Attr equals the node's Attr as well.
                            if (fi.Version == ni.LV && fi.Attr == ni.Attr)
                            {
                                res = this.BackupFile(fi);
                                if (!res.Succeed())
                                    return res;

                                ltr.RemoveNode(ni);

                                Log.d("[Lfs.BackupDirectoryWithNoChanged] remove dir: {0} ", fi.FullName);
                            }                            
                        }
                    }
                    Log.d("[Lfs.BackupDirectoryWithNoChanged] skip dir: {0} ", fi.FullName);
                    stack.Pop();
                    continue;
                }

                // A file is left untouched when its node is a directory or its Version differs
                // from LV. Otherwise it is backed up and its node removed.
                if (!fi.IsDirectory())
                {
                    if (ni.IsDirectory())
                    {
                        stack.Pop();
                        continue;
                    }
                    
                    if (fi.Version == ni.LV)
                    {
                        res = this.BackupFile(fi);
                        if (!res.Succeed())
                            return res;

                        ltr.RemoveNode(ni);
                        stack.Pop();
                        Log.d("[Lfs.BackupDirectoryWithNoChanged] remove file: {0} ", fi.FullName);
                    }
                    else
                    {
                        stack.Pop();
                    }


                    continue;
                }


                // A local directory whose node is a file is left in place together with everything
                // under it.
                if (!ni.IsDirectory())
                {
                    stack.Pop();
                    continue;
                }


                Dictionary<string, LFileInfo> refkeys = new Dictionary<string, LFileInfo>();


                var ul = this.List(fi);
                foreach (var cLI in ul)
                {
                    refkeys.Add(cLI.Name, cLI);

                    // A local child with no node is not pushed and stays on disk, so on its second
                    // visit this directory is still non-empty and is kept.
                    var cNI = ltr.GetChild(ni, cLI.Name);
                    if (cNI != null)
                        stack.Push(new DeleteStackItem(cNI, cLI));
                }


                // Ltr children with no listed local entry are dropped here, as in
                // TryRemoveDirectory.
                var lunl = ltr.List(ni);
                foreach (var cNI in lunl)
                {
                    if (!refkeys.ContainsKey(cNI.Name))
                    {
                        Log.d("[Lfs.BackupDirectoryWithNoChanged] unref ltr: {0}", cNI.Name);
                        ltr.RemoveNode(cNI);
                    }
                }

                item.Scaned = true;
            }

            return res;
        }
    }
}
