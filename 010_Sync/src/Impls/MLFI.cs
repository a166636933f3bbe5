/*
 * A node in an in-memory tree of local files, holding a parent link, attributes, size, times and a
 * Seed that MLfs uses to produce file content. Children are keyed by lowercased name, so add,
 * remove and lookup ignore case while each child keeps its own Name. ToInfo turns a node into an
 * LFileInfo at a path the caller supplies.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using Sync.Common;
using Sync.Models;

namespace Sync.Impls
{
    public class MLFI
    {
        public MLFI Parent;
        public int Seed;
        public string Name;
        public int Attr;
        public string FullName;
        public long Size;
        public long ATime;
        public long CTime;
        public long MTime;

        public ConcurrentDictionary<string, MLFI> Items;

        public MLFI()
        {
            Items =
                new ConcurrentDictionary<string, MLFI>();
        }

        /// <summary>
        /// Returns false and keeps the existing child when a name differing only in case is already
        /// present.
        /// </summary>
        public bool TryAddChild(string name, MLFI c)
        {
            var its = name.ToLowerInvariant();
            return Items.TryAdd(its, c);
        }

        public MLFI TryRemoveChild(string name)
        {
            MLFI c;
            var its = name.ToLowerInvariant();
            if (Items.TryRemove(its, out c))
                return c;
            return null;
        }

        public MLFI GetChild(string name)
        {
            MLFI c;
            var its = name.ToLowerInvariant();
            if (Items.TryGetValue(its, out c))
                return c;
            return null;
        }

        public IEnumerable<MLFI> List()
        {
            foreach (var i in Items)
            {
                var lfi = i.Value;
                yield return lfi;
            }
        }

        public override string ToString()
        {
            return string.Format(
                "{0}(Local, v:{1}, a:{2})",
                Name, MTime, Attr);
        }

        public LFileInfo ToInfo(string fullPath)
        {
            var lfi = new LFileInfo();
            Update(lfi, this);
            lfi.FullName = fullPath;

            return lfi;
        }

        /// <summary>
        /// Copies from lfi, not from this node; FullName is not stored on MLFI and is left for the
        /// caller to set.
        /// </summary>
        public void Update(LFileInfo info, MLFI lfi)
        {
            info.Name = lfi.Name;
            info.ATime = lfi.ATime;
            info.Attr = lfi.Attr;
            info.CTime = lfi.CTime;
            info.MTime = lfi.MTime;
            info.Size = lfi.Size;
        }

        /// <summary>
        /// Bit 0x10 is the one MLfs sets in Attr for the directories it creates.
        /// </summary>
        public bool IsDirectory()
        {
            return (Attr & 0x10) != 0;
        }
    }
}
