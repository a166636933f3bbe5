// Stand-in for the cloud disk client's replies (Nano.Xapi.Netdisk.Model).
using System.Collections.Generic;

namespace Nano.Xapi.Netdisk.Model
{
    public class NdResponse
    {
        public string Stat = "OK";
        public string Message = "";
        public bool Succeeded { get { return Stat == "OK"; } }
    }

    public class NdFsListResponse : NdResponse
    {
        public List<Item> Items = new List<Item>();

        public class Item
        {
            public long Fid;
            public long ParentId;
            public string Name;
            public string Path;
            public int Attr;
            public long Rights;
            public long Size;
            public string Stor;
            public long ATime;
            public long CTime;
            public long MTime;
            public long SMTime;
            public long RSMTime;
        }
    }

    public class NdFsInfoResponse : NdResponse
    {
        public NdFsListResponse.Item Item;
    }

    public class NdRequestUploadPartInfo
    {
        public byte[] Sha1;
        public int Size;
    }

    public class NdRequestUploadResponse : NdResponse
    {
        public bool Existed;
        public NdFsListResponse.Item Item;
        public List<Node> Nodes;
        public string UploadId;

        public class Node
        {
            public string Addr;
        }
    }

    public class NdUploadPartResponse : NdResponse
    {
        public string CommitId;
    }

    public class NdRequestDownloadResponse : NdResponse
    {
        public List<Part> Parts = new List<Part>();

        public class Part
        {
            public uint Crc;
            public string Id;
            public int Size;
            public List<Node> Nodes;
        }

        public class Node
        {
            public int Access;
            public string Addr;
            public int Weight;
        }
    }

    public class NdLoginResponse : NdResponse
    {
        public string Token;
    }

    public class NdGetUserInfoResponse : NdResponse
    {
        public long Uid;
        public string NickName;
    }
}
