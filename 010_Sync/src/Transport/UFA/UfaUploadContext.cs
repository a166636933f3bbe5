/*
 * Holds the resumable state of a single UFA upload. Part records are kept in an IUploadSet under
 * this item's Id and are converted to and from Part through UploadMetaDb. Jobs read and update
 * parts by index, and Update saves the item itself.
 */
namespace Sync.Transport.UFA {
    using System.Collections.Generic;
    using Nano.Xapi.Netdisk.Model;
    using Sync.Database;
    using Sync;
    using Sync.Common;

    public class UfaUploadContext : UploadItem {
        private IUploadSet Set { get; }

        public string LocalPath { get; set; }

        /// <summary>
        /// UploadId and Nodes come from the server's upload request; UfaUploadJob sends each part
        /// to the first node's address.
        /// </summary>
        public string UploadId;
        public List<NdRequestUploadResponse.Node> Nodes;
        public List<UfaUploadJob> Jobs;

        public UfaUploadContext(IUploadSet set) {
            Set = set;
            ST = StorageType.Ufa;
        }

        public int GetPartsCount() {
            return Set.GetPartCount(Id);
        }

        public void ClearParts() {
            Set.ClearParts(Id);
        }

        public void AddPart(int index, byte[] sha1, int size) {
            Set.AddPart(Id, index, sha1, size);
        }

        public bool UpdatePart(Part part) {
            return Set.UpdatePart(Id, part.Index, x => {
                return UploadMetaDb.FromPart(x, part);
            });
        }

        /// <summary>
        /// Adds [pos, pos+length) to the stored part's Range and saves it. A zero or negative
        /// length, or a negative pos, leaves the range unchanged, while a missing part fails
        /// G.Verify.
        /// </summary>
        public void AddPartRange(int index, int pos, int length) {
            var c = Set.GetPart(Id, index);
            G.Verify(c != null, "ERROR_INTERNAL_ERROR");
            if (length > 0 && pos >= 0) {
                c.Range.Add(pos, (pos + length));
                Set.UpdatePartRange(Id, index, c.Range);
            }
        }

        public Part GetPart(int index) {
            var part = Set.GetPart(Id, index);
            if (part == null) return null;
            return UploadMetaDb.ToPart(part);
        }

        public override bool Update() {
            return Set.UpdateItem(Id, x => {
                return UploadMetaDb.FromContext(x, this);
            });
        }

        /// <summary>
        /// Range holds the byte spans reported so far. A non-empty CommitId marks the part as
        /// uploaded, and UfaUploadJob then skips it.
        /// </summary>
        public class Part {
            public int Index;
            public byte[] Sha1;
            public int Size;
            public XRange Range;
            public string CommitId;
        }
    }
}
