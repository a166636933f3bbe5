/*
 * Describes a remote file or directory: Version is RSMTime, LCName gives the lowercased name and
 * IsDirectory tests bit 0x10.
 */
using Nano.Xapi.Netdisk.Model;
using Sync.Common;

namespace Sync.Models
{
    public class RFileInfo
    {
        public long Fid;
        public string Name;
        public long Rights;
        public int Attr;
        public long Size;
        public long ATime;
        public long CTime;
        public long MTime;
        public long RSMTime;
        public XUri Uri;
        public string Stor;

        public long Version { get { return RSMTime; } }

        public string LCName { get { return Name?.ToLowerInvariant(); } }

        /// <summary>
        /// Copies the fields of one netdisk list item and takes the URI from the caller; MTime is
        /// not set and stays zero.
        /// </summary>
        public static RFileInfo From(XUri uri,
            Nano.Xapi.Netdisk.Model.NdFsListResponse.Item item)
        {
            var rfi = new RFileInfo();
            rfi.Uri = uri;
            rfi.Fid = item.Fid;
            rfi.Name = item.Name;
            rfi.RSMTime = item.RSMTime;
            rfi.Attr = item.Attr;
            rfi.Rights = item.Rights;
            rfi.Size = item.Size;
            rfi.ATime = item.ATime;
            rfi.CTime = item.CTime;
            rfi.Stor = item.Stor;

            return rfi;
        }

        public bool IsDirectory()
        {
            return ((Attr & 0x10) == 0x10);
        }

        /// <summary>
        /// True when ACLRight.CheckRight finds Right.SYNC in Rights.
        /// </summary>
        public bool Syncable
        {
            get
            {
                return ACLRight.CheckRight(Rights, Right.SYNC);
            }
        }

        /// <summary>
        /// v shows Version, that is RSMTime.
        /// </summary>
        public override string ToString()
        {
            return string.Format(
                "{0}(Remote, v:{1}, r:{2}, a:{3}, f:{4})",
                Name, Version, Rights, Attr, Fid);
        }
    }
}
