/*
 * Converts stored upload records to and from the upload context used during transfer. Items become
 * UfaUploadContext objects bound to an upload set, parts map both ways, and node entries keep only
 * their address. Each From method refuses to write when its identifying key differs.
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
using Upm = Sync.Database.UploadMeta;

namespace Sync.Database
{
    using Item = UploadMeta.Item;
    using Part = UploadMeta.Part;
    using Node = UploadMeta.Node;

    /// <summary>
    /// Define methods for model UploadMeta.
    /// </summary>
    public static class UploadMetaDb
    {
        #region Item <---->UploadContext
        /// <summary>
        /// Node entries are converted one by one into the server response node type.
        /// </summary>
        public static UfaUploadContext ToContext(this Item it, IUploadSet set)
        {
            UfaUploadContext ctx = new UfaUploadContext(set);
            ctx.Path = it.Path;
            ctx.Uri = it.Uri;
            ctx.MTime = it.MTime;
            ctx.Stat = it.Stat;
            ctx.Id = it.Id;
            ctx.ErrorCount = it.ErrorCount;
            ctx.UploadId = it.UploadId;
            ctx.Nodes = it.Nodes.ToList(x => x.ToNdNode());
            return ctx;
        }
        public static bool FromContext(this Item it, UfaUploadContext ctx)
        {
            // Returns false and writes nothing when the Ids differ; Id itself is never
            // overwritten.
            if (it.Id != ctx.Id) return false;
            it.Path = ctx.Path;
            it.Uri = ctx.Uri;
            it.MTime = ctx.MTime;
            it.Stat = ctx.Stat;
            it.UploadId = ctx.UploadId;
            it.ErrorCount = ctx.ErrorCount;
            it.Nodes = ctx.Nodes.ToList(x => x.ToNode());
            return true;
        }
        public static UfaUploadContext.Part ToPart(this Part p)
        {
            UfaUploadContext.Part part = new UfaUploadContext.Part();
            part.Index = p.Index;
            part.Size = p.Size;
            part.Sha1 = p.Sha1;
            part.Range = p.Range.Clone();
            part.CommitId = p.CommitId;
            return part;
        }
        public static bool FromPart(this Part p, UfaUploadContext.Part part)
        {
            // Parts are matched by Index. A part with another Index returns false and leaves p
            // unchanged.
            if (p.Index != part.Index)
                return false;
            p.Index = part.Index;
            p.Size = part.Size;
            p.Sha1 = part.Sha1;
            p.Range = part.Range.Clone();
            p.CommitId = part.CommitId;
            return true;
        }
        /// <summary>
        /// Only Addr carries across in either direction, so a node built here has no other field
        /// set.
        /// </summary>
        public static Node ToNode(this NdRequestUploadResponse.Node it)
        {
            return new UploadMeta.Node() { Addr = it.Addr };
        }
        public static NdRequestUploadResponse.Node ToNdNode(this Node it)
        {
            NdRequestUploadResponse.Node r = new NdRequestUploadResponse.Node();
            r.Addr = it.Addr;
            return r;
        }
        #endregion
    }
}
