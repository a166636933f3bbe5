/*
 * Holds cache entries in memory, keyed by download id, and places them into the local file tree.
 * Create registers a detached entry, and MoveTo later hands it to MLfs.Replace at a sync path.
 */
using Nano.Xapi.Netdisk.Model;
using Sync.Common;
using Sync.Controls;
using Sync.Engines;
using Sync.Models;
using System;
using System.Collections.Concurrent;

namespace Sync.Impls
{
    internal class MCFI : MLFI
    {

    }

    internal class MCacheManager : ICacheManager
    {
        public SyncControler Ctrl { get; }
        /// <summary>
        /// MoveTo reads an entry from here but does not remove it.
        /// </summary>
        public ConcurrentDictionary<string, MCFI> Caches;

        public MCacheManager(SyncControler ctx)
        {
            Ctrl = ctx;
            Caches = new ConcurrentDictionary<string, MCFI>();
        }

        public void MoveTo(string id, string subPath)
        {
            var lfs = Ctrl.Ctx.Engine.Lfs as MLfs;
            var ci = null as MCFI;
            var rval = Caches.TryGetValue(id, out ci);
            G.Verify(rval, "LERR_LFS_FILE_NOT_FOUND");
            lfs.Replace(subPath, ci);
        }

        /// <summary>
        /// Only builds the path under the directory returned by Ctrl.MakeCacheDirectory; no file is
        /// created for the id here.
        /// </summary>
        public string MakeCachePath(string id)
        {
            var cacheRoot = Ctrl.MakeCacheDirectory();
            return XPath.Combine(cacheRoot, id);
        }

        public MCFI Create(string id, string name, long size, int seed)
        {
            // Parent stays null, so the entry belongs to no tree until MoveTo places it.
            var ci = new MCFI
            {
                Parent = null,
                Name = name, Size = size, Seed = seed, Attr = 0,
            };
            // A second Create with the same id fails in G.Verify with LERR_LFS_FILE_EXISTS.
            var rval = Caches.TryAdd(id, ci);
            G.Verify(rval, "LERR_LFS_FILE_EXISTS");
            return ci;
        }
    }
}
