/*
 * Converts stored download records to and from the download context used during transfer. An Item
 * becomes a UfaDownloadContext bound to a download set, and a stored Part becomes a context part.
 * Node entries map both ways between the stored Node and the server response node type. ToContext
 * and FromContext form a pair, but FromContext writes back only when the Ids match.
 */
using System;
using System.Linq;

using Sync.Cores;
using Sync.Controls;
using Sync.Engines;
using Sync.Database;
using Sync.Engines.Impls;
using Sync.Models;
using Sync.Transport;

using Sync.Common;
using Sync.Transport.UFA;

using Nano.Json;
using Nano.Xapi;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using DM = Sync.Database.DownloadMeta;

namespace Sync.Database
{
    using Item = DownloadMeta.Item;
    using Part = DownloadMeta.Part;
    using Node = DownloadMeta.Node;

    /// <summary>
    /// Define methods for model DownloadMeta.
    /// </summary>
    public static class DownloadMetaDb
    {
        #region Item <---->DownloadContext
        /// <summary>
        /// Copies each listed field into a new context bound to set.
        /// </summary>
        public static UfaDownloadContext ToContext(this Item it, IDownloadSet set)
        {
            UfaDownloadContext ctx = new UfaDownloadContext(set);
            ctx.Path = it.Path;
            ctx.Uri = it.Uri;
            ctx.Size = it.Size;
            ctx.Stor = it.Stor;
            ctx.MTime = it.MTime;
            ctx.LMTime = it.LMTime;
            ctx.Stat = it.Stat;
            ctx.Id = it.Id;
            ctx.DownloadId = it.DownloadId;
            ctx.Prepared = it.Prepared;
            // CachePath is not taken from the stored item, so every context built here starts
            // without one.
            ctx.CachePath = null;
            return ctx;
        }
        /// <summary>
        /// Returns false and leaves the item untouched when the Ids differ. Id and LMTime are not
        /// written back, so the item keeps its own values for both.
        /// </summary>
        public static bool FromContext(this Item it, UfaDownloadContext ctx)
        {
            if (it.Id != ctx.Id) return false;
            it.Path = ctx.Path;
            it.Uri = ctx.Uri;
            it.Size = ctx.Size;
            it.Stor = ctx.Stor;
            it.MTime = ctx.MTime;
            it.Stat = ctx.Stat;
            it.DownloadId = ctx.DownloadId;
            it.Prepared = ctx.Prepared;
            return true;
        }

        public static UfaDownloadContext.Part ToPart(this Part p)
        {
            UfaDownloadContext.Part part = new UfaDownloadContext.Part();
            part.Index = p.Index;
            part.Id = p.Id;
            part.Crc = p.Crc;
            part.Size = p.Size;
            // A new XRange is filled from the stored range, so the part never holds the stored
            // Range object itself.
            part.Ranges = new XRange();
            part.Ranges.Copy(p.Range);
            part.Nodes = p.Nodes.ToList(x => x.ToNdNode());
            return part;
        }
        /// <summary>
        /// ToNdNode and ToNode are inverses over Access, Addr and Weight; no other field crosses.
        /// </summary>
        public static NdRequestDownloadResponse.Node ToNdNode(this Node it)
        {
            NdRequestDownloadResponse.Node r = new NdRequestDownloadResponse.Node();
            r.Access = it.Access;
            r.Addr = it.Addr;
            r.Weight = it.Weight;
            return r;
        }
        public static Node ToNode(this NdRequestDownloadResponse.Node it)
        {
            return new Node
            {
                Access = it.Access,
                Addr = it.Addr,
                Weight = it.Weight,
            };
        }
        #endregion
    }
}
