/*
 * Download item for Ufa storage that keeps its per-part state in the IDownloadSet, keyed by the
 * item Id. That state covers the part count and part records with CRC, nodes and received byte
 * ranges. Id must be set before any part method is called, since every call reads it. Parts are
 * converted to and from database records through DownloadMetaDb.
 */
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Sync.Common;
using Sync.Database;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Sync.Transport.UFA
{
    public class UfaDownloadContext : DownloadItem
    {
        public XUri Uri;
        public string DownloadId;
        public IDownloadSet Set { get; }
        public string Prepared;
        public List<UfaDownloadJob> Jobs;

        public UfaDownloadContext(IDownloadSet set)
        {
            this.ST = StorageType.Ufa;
            Set = set;
        }

        public string CachePath   { get; set; }

        public int GetPartsCount()
        {
            return Set.GetPartCount(Id);
        }

        public void ClearParts()
        {
            Set.ClearParts(Id);
        }

        public void AddPart(int index, uint crc, string partId, int size, IEnumerable<NdRequestDownloadResponse.Node> nodes)
        {
            IEnumerable<DownloadMeta.Node> _nodes = nodes.Transform(x => DownloadMetaDb.ToNode(x));
            Set.AddPart(Id, index, crc, partId, size, _nodes);
        }

        /// <summary>
        /// The callback rewrites the stored record only when its Index matches, copying id, CRC,
        /// nodes and ranges from the given part.
        /// </summary>
        public bool UpdatePart(Part part)
        {
            return Set.UpdatePart(Id, part.Index, (x) =>
            {
                if (x.Index != part.Index)
                    return false;

                x.Id = part.Id;
                x.Crc= part.Crc;
                x.Nodes = part.Nodes.ToList(n => DownloadMetaDb.ToNode(n));
                x.Range = new XRange();
                x.Range.Copy(part.Ranges);
                return true;
            });
        }

        /// <summary>
        /// Records bytes [pos, pos+length) as received so a later job skips them, e.g. pos 1024
        /// with length 512 adds [1024,1536); zero or negative length, or negative pos, changes
        /// nothing.
        /// </summary>
        public void AddPartRange(int index, int pos, int length)
        {
            var p = Set.GetPart(Id, index);
            G.Verify(p != null, "ERROR_INTERNAL_ERROR");
            if (length > 0 && pos >= 0)
            {
                p.Range.Add(pos, pos + length);
                Set.UpdatePartRange(Id, index, p.Range);
            }
        }

        /// <summary>
        /// Returns null when no part with that index is stored.
        /// </summary>
        public Part GetPart(int index)
        {
            var c = Set.GetPart(Id, index);

            return c == null ? null : DownloadMetaDb.ToPart(c);
        }

        public override bool Update()
        {
            return Set.UpdateItem(Id, (x) => DownloadMetaDb.FromContext(x, this));
        }

        public class Part
        {
            public int Index;
            public uint Crc;
            public string Id;
            public int Size;
            public List<NdRequestDownloadResponse.Node> Nodes;
            public XRange Ranges;
        }

    }
}
