/*
 * Implements AbstructLfs as an in-memory local file system over the MLFI tree at Root. It turns
 * full paths into sync paths through the context and walks the tree by name with XTree. File
 * content is never stored; OpenFile builds it from a node's Size and Seed. Root must be assigned
 * before any lookup, and Timestamp supplies rising times for directories created along a path.
 */
using Sync.Common;
using Sync.Engines;
using Sync.Engines.Impls;
using Sync.Models;
using System;
using System.Collections.Generic;
using System.IO;

namespace Sync.Impls
{
    public class MLfs : AbstructLfs
    {
        public MLFI Root;
        /// <summary>
        /// Starts at 1000 and grows by one for each directory GetOrCreateDirectory creates.
        /// </summary>
        public long Timestamp;

        public MLfs(SyncContext ctx) : base(ctx)
        {
            Ctx = ctx; 
            Timestamp = 1000;
        }

        /// <summary>
        /// Adds a given node under the parent directory of syncPath. The add result goes to
        /// G.Verify with LERR_LFS_FILE_EXISTS when a child of that name, in any case, is already
        /// present.
        /// </summary>
        internal LFileInfo Replace(string syncPath, MLFI cfi)
        {
            var spd = XPath.GetDirectory(syncPath);
            var spn = XPath.GetFileName(syncPath);

            var p = FindByPathX(spd);
            var b = p.TryAddChild(spn, cfi);
            cfi.Parent = p;
            G.Verify(b, "LERR_LFS_FILE_EXISTS");

            return cfi.ToInfo(Ctx.GetFullPath(syncPath));
        }

        public override Stream OpenFile(LFileInfo lfi)
        {
            var t = FindByLfi(lfi);
            // The buffer is rebuilt on every open from Size, cast to int, and Seed, cast to byte.
            var buff = XBufferKit.MakeData((int)t.Size, (byte)t.Seed);
            return new MemoryStream(buff);
        }

        public override bool Exists(LFileInfo lfi)
        {
            var cfi = FindByLfi(lfi);
            return cfi != null;
        }

        /// <summary>
        /// As an iterator, the lookup runs only when the result is enumerated. A file yields
        /// nothing, and each child's path joins lfi.FullName with the child's stored Name, not its
        /// lowercase key.
        /// </summary>
        public override IEnumerable<LFileInfo> Select(LFileInfo lfi, 
            Predicate<LFileInfo> pred)
        {
            if (lfi.IsDirectory())
            {
                var cfi = FindByLfi(lfi);
                foreach (var x in cfi.Items)
                {
                    var fp = XPath.Combine(lfi.FullName, x.Value.Name);
                    var q = x.Value.ToInfo(fp);
                    if (pred == null || pred(q))
                        yield return q;
                }
            }
        }

        protected override XResult RemoveFile(string fullPath)
        {
            try
            {
                InternalRemove(fullPath);
                return XResult.OK;
            }
            catch (Exception e)
            {
                return XResult.Parse(e);
            }
        }

        protected override XResult RemoveDirectory(string fullPath)
        {
            try
            {
                InternalRemove(fullPath);
                return XResult.OK;
            }
            catch (Exception e)
            {
                return XResult.Parse(e);
            }
        }

        /// <summary>
        /// Creates any missing directories along syncPath and returns the last one as LFileInfo, or
        /// null when XTree.MakePath gives no node.
        /// </summary>
        protected override LFileInfo EnableDirectory(string syncPath)
        {
            var cfi = EnableDirectoryX(syncPath);
            return cfi?.ToInfo(Ctx.GetFullPath(syncPath));
        }

        protected override LFileInfo FindByPath(string syncPath)
        {
            var cfi = FindByPathX(syncPath);
            return cfi?.ToInfo(Ctx.GetFullPath(syncPath));
        }

        /// <summary>
        /// A path that is not found is ignored; removing the node from its parent drops its whole
        /// subtree with it.
        /// </summary>
        private void InternalRemove(string fullPath)
        {
            var its = Ctx.GetSyncPath(fullPath);

            var f = FindByPathX(its);
            if (f == null) return;

            var p = f.Parent;
            p.TryRemoveChild(f.Name);
        }

        private MLFI FindByLfi(LFileInfo lfi)
        {
            var its = Ctx.GetSyncPath(lfi.FullName);
            return FindByPathX(its);
        }

        internal MLFI FindByPathX(string syncPath)
        {
            return XTree.GetNode(Root, syncPath, (p, n) => p.GetChild(n));
        }

        private MLFI EnableDirectoryX(string syncPath)
        {
            return XTree.MakePath(Root, syncPath, GetOrCreateDirectory);
        }

        /// <summary>
        /// An existing child of that name is returned as is, whether or not it is a directory.
        /// </summary>
        private MLFI GetOrCreateDirectory(MLFI p, string name)
        {
            var c = p.GetChild(name);
            if (c != null) return c;

            c = new MLFI
            {
                Parent = p,
                Attr = 0x10,
                Name = name,
                Size = 0,
                Seed = 0
            };

            // All three times share one counter value, and the counter advances once.
            c.CTime =
                c.ATime =
                c.MTime = Timestamp++;

            p.TryAddChild(name, c);
            return c;
        }
    }
}
