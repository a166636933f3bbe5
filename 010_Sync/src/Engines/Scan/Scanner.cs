/*
 * Base for the up and down scanners. It keeps the engine and scan context and supplies shared
 * helpers: mapping sync paths and local entries to URIs through Engine.Ctx, finding a local file
 * that matches a tree node, testing whether a local subtree differs from the tree, and listing
 * local children while tolerating a vanished directory.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Sync.Common;
using Nano.Ext.Logs;
using Sync.Models;

namespace Sync.Engines.Scan
{
    public abstract class Scanner
    {
        public SyncEngine Engine { get; }
        public ScanContext Ctx { get; }

        public Scanner(SyncEngine engine, ScanContext sc)
        {
            Engine = engine;
            Ctx = sc;
        }

        public XUri GetUriBySyncPath(string syncPath)
        {
            return Engine.Ctx.SyncPathToUri(syncPath);
        }

        public XUri CombineUriBySyncPath(string syncPath, string name)
        {
            string path = XPath.Combine(syncPath, name);
            return GetUriBySyncPath(path);
        }

        public XUri GetUriByLfi(LFileInfo info)
        {
            string syncPath = Engine.Ctx.GetSyncPath(info.FullName);
            return Engine.Ctx.SyncPathToUri(syncPath);
        }

        /// <summary>
        /// Returns the first local file whose Version equals the node's LV and whose CalcStor value
        /// equals its Stor. Directories are skipped, and a directory node matches nothing, so the
        /// result is null.
        /// </summary>
        public LFileInfo FindSameFile(ScanContext ctx, NodeInfo lni, IEnumerable<LFileInfo> lfis)
        {
            foreach (var fi in lfis)
            {
                if (fi.IsDirectory() || lni.IsDirectory())
                    continue;

                if (fi.Version != lni.LV)
                    continue;

                string file_stor = ctx.CalcStor(fi);
                if (lni.Stor == file_stor)
                {
                    return fi;
                }
            }

            return null;
        }

        /// <summary>
        /// The callback reports whether one local entry agrees with its tree node. A missing node,
        /// a kind mismatch, or a file whose Version differs from LV gives false, unless
        /// opq.IsDownloading reports that path. Example: file Version 5, node LV 4, not downloading
        /// gives false. The method returns the negation of Traverse's result.
        /// </summary>
        public bool IsLDirectoryModified(ScanContext ctx, LFileInfo lfi, NodeInfo lni)
        {
            var lfs = ctx.Lfs;
            var ltr = ctx.Ltr;
            var opq = ctx.Opq;

            var list = new List<LFileInfo>();

            XTree.EnumNode<LFileInfo> enum_child = (p) => LfsEnumChild(lfs, p);
            XTree.ProcNode<LFileInfo> proc_check = (p, c) =>
            {
                string path = ctx.GetSyncPath(c.FullName);
                var ni = ltr.GetNode(path);
                Engine.PeekForNext();

                if (ni == null)
                {
                    return false;
                }

                if (c.IsDirectory())
                {
                    if (ni.IsDirectory())
                        return true;
                    return false;
                }
                else
                {
                    if (ni.IsDirectory())
                        return false;

                    if (c.Version != ni.LV)
                    {
                        if (opq.IsDownloading(path))
                            return true;
                        return false;
                    }

                    return true;
                }
            };

            bool ret = XTree.Traverse(lfi, enum_child, proc_check);
            return !ret;
        }

        /// <summary>
        /// A directory removed mid-scan yields no children instead of failing the traversal.
        /// </summary>
        protected IEnumerable<LFileInfo> LfsEnumChild(ILfs lfs, LFileInfo p)
        {
            try
            {
                return lfs.List(p);
            }
            catch (DirectoryNotFoundException)
            {
                return new List<LFileInfo>();
            }
        }

        public abstract void Start(ScanContext ctx);

    }
}
