/*
 * A node in an in-memory tree of remote files, carrying Fid, Rights, RSMTime and Stor besides
 * attributes, size and times. Children are keyed by lowercased name, as in MLFI. ToInfo turns a
 * node into an RFileInfo at a URI the caller supplies.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using Sync.Common;
using Sync.Models;

namespace Sync.Impls
{
    public class MRFI
    {
        public MRFI Parent;
        public long Fid;
        public string Name;
        public long Rights;
        public int Attr;
        public long Size;
        public long ATime;
        public long CTime;
        public long MTime;
        public long RSMTime;
        public string Stor;
        public byte Seed;

        public ConcurrentDictionary<string, MRFI> Items;

        public MRFI()
        {
            Items =
                new ConcurrentDictionary<string, MRFI>();
        }

        public bool TryAddChild(string name, MRFI c)
        {
            var its = name.ToLowerInvariant();
            return Items.TryAdd(its, c);
        }

        public bool TryRemoveChild(string name)
        {
            MRFI c;
            var its = name.ToLowerInvariant();
            return Items.TryRemove(its, out c);
        }

        /// <summary>
        /// Returns null when the name is absent, since TryGetValue leaves c at its default.
        /// </summary>
        public MRFI GetChild(string name)
        {
            MRFI c;
            var its = name.ToLowerInvariant();
            if (Items.TryGetValue(its, out c))
            {
                return c;
            }
            return c;
        }

        public RFileInfo ToInfo(XUri uri)
        {
            var rfi = new RFileInfo();
            UpdateInfo(rfi, this);
            rfi.Uri = uri;

            return rfi;
        }

        /// <summary>
        /// MTime and Seed are not copied; RFileInfo reports RSMTime as its Version, so that value
        /// carries over.
        /// </summary>
        public void UpdateInfo(RFileInfo rfi, MRFI item)
        {
            rfi.Fid = item.Fid;
            rfi.Name = item.Name;
            rfi.RSMTime = item.RSMTime;
            rfi.Attr = item.Attr;
            rfi.Rights = item.Rights;
            rfi.Size = item.Size;
            rfi.ATime = item.ATime;
            rfi.CTime = item.CTime;
            rfi.Stor = item.Stor;
        }

        public bool IsDirectory()
        {
            return (Attr & 0x10) != 0;
        }

        /// <summary>
        /// The v field shows RSMTime, matching RFileInfo.ToString.
        /// </summary>
        public override string ToString()
        {
            return string.Format(
                "{0}(Remote, v:{1}, r:{2}, a:{3}, f:{4})",
                Name, RSMTime, Rights, Attr, Fid);
        }
    }
}
