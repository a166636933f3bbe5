// Stand-in for the cloud disk client's calls (Nano.Xapi.Netdisk.Protocal), served by the folder disk (XDisk).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using Nano.Xapi.Netdisk.Model;
using static Nano.Xapi.Netdisk.Api.XUfa;

namespace Nano.Xapi.Netdisk.Protocal
{
    /// <summary>Calls served by the folder disk of the agent's context.</summary>
    public class XApi
    {
        protected XContext Context { get; }

        public XApi(XContext context)
        {
            Context = context;
        }

        protected T Run<T>(Func<XDisk, T> op) where T : NdResponse, new()
        {
            return XDisk.Run(Context.Root, op);
        }
    }

    /// <summary>The fs calls: an item by its space id and path.</summary>
    public class FsApi : XApi
    {
        public FsApi(XContext context) : base(context)
        {
        }

        public NdFsListResponse ListByPath(long id, string path, int pIndex, int pSize)
        {
            return Run(d => new NdFsListResponse { Items = d.List(id, path, pIndex, pSize) });
        }

        public NdFsInfoResponse InfoByPath(long id, string path)
        {
            return Run(d => new NdFsInfoResponse { Item = d.Get(id, path) });
        }

        public NdResponse MkdirByPath(long id, string path)
        {
            return Run(d => { d.Mkdir(id, path); return new NdResponse(); });
        }

        public NdResponse RenameByPath(long sid, string src, long did, string dst, bool keep, long preid)
        {
            return Run(d => { d.Rename(sid, src, did, dst, keep); return new NdResponse(); });
        }

        public NdResponse RmByPath(long id, string path)
        {
            return Run(d => { d.Remove(id, path); return new NdResponse(); });
        }

        public NdRequestUploadResponse RequestUploadByPath(long id, string path, bool overwrite, bool isCreateDir, long size, long ctime, long mtime, List<NdRequestUploadPartInfo> parts, bool flag)
        {
            return Run(d => d.RequestUpload(id, path, overwrite, isCreateDir, ctime, mtime, parts));
        }

        public NdFsInfoResponse CommitUploadByPath(long id, string path, bool overwrite, bool isCreateDir, long size, string uploadId, long ctime, long mtime, IEnumerable<string> commitIds, bool flag)
        {
            return Run(d => new NdFsInfoResponse { Item = d.CommitUpload(id, path, overwrite, isCreateDir, uploadId, ctime, mtime, commitIds) });
        }

        public NdRequestDownloadResponse RequestDownloadByStor(string stor, long pos, long length)
        {
            return Run(d => d.RequestDownload(stor, pos, length));
        }

        public NdRequestDownloadResponse RequestDownloadByPath(long id, string path, long pos, long length)
        {
            return Run(d => d.RequestDownload(d.Get(id, path).Stor, pos, length));
        }
    }

    /// <summary>The file calls: an item by its uri, "protocol:id/path".</summary>
    public class FileApi : FsApi
    {
        public FileApi(XContext context) : base(context)
        {
        }

        static long Id(string uri)
        {
            var s = uri.Substring(uri.IndexOf(':') + 1);
            return long.Parse(s.Split('/')[0]);
        }

        static string PathOf(string uri)
        {
            var s = uri.Substring(uri.IndexOf(':') + 1);
            return s.Contains('/') ? s.Substring(s.IndexOf('/')) : "/";
        }

        public NdFsListResponse ListByPath(string uri, int pIndex, int pSize)
        {
            return ListByPath(Id(uri), PathOf(uri), pIndex, pSize);
        }

        public NdFsInfoResponse FileInfoByPath(string uri)
        {
            return InfoByPath(Id(uri), PathOf(uri));
        }

        public NdResponse MkdirByPath(string uri)
        {
            return MkdirByPath(Id(uri), PathOf(uri));
        }

        public NdResponse RenameByPath(string src, string dst, bool keep, long preid)
        {
            return RenameByPath(Id(src), PathOf(src), Id(dst), PathOf(dst), keep, preid);
        }

        public NdResponse RmByPath(List<string> uris)
        {
            return Run(d => { uris.ForEach(x => d.Remove(Id(x), PathOf(x))); return new NdResponse(); });
        }

        public NdRequestUploadResponse RequestUploadByPath(string uri, bool overwrite, bool isCreateDir, long size, long ctime, long mtime, List<NdRequestUploadPartInfo> parts, bool flag)
        {
            return RequestUploadByPath(Id(uri), PathOf(uri), overwrite, isCreateDir, size, ctime, mtime, parts, flag);
        }

        public NdFsInfoResponse CommitUploadByPath(string uri, bool overwrite, bool isCreateDir, long size, string uploadId, long ctime, long mtime, IEnumerable<string> commitIds, bool flag)
        {
            return CommitUploadByPath(Id(uri), PathOf(uri), overwrite, isCreateDir, size, uploadId, ctime, mtime, commitIds, flag);
        }

        public NdRequestDownloadResponse RequestDownloadByPath(string uri, long pos, long length)
        {
            return RequestDownloadByPath(Id(uri), PathOf(uri), pos, length);
        }
    }

    /// <summary>
    /// Part transfers with the node at addr (a disk folder): an upload part is read through the
    /// delegate, checked against its SHA-1 and kept under it (its commit id) for the commit; a
    /// download part is written through the delegate, range by range.
    /// </summary>
    public class XUfaApi
    {
        public static string ToHex(byte[] data)
        {
            return BitConverter.ToString(data).Replace("-", "").ToLowerInvariant();
        }

        public NdUploadPartResponse UploadPart(string addr, string uploadId, int index, int size, int blockSize, byte[] sha1, IUploadPartDelegate d)
        {
            var rsp = XDisk.Run(addr, x => {
                if (!x.Uploads.ContainsKey(uploadId)) throw new XDisk.Failure("LERR_UPLOAD_UFA_UPLOADID_EXPIRED", uploadId);
                return new NdUploadPartResponse { CommitId = x.PartPath(ToHex(sha1)) };
            });
            if (!rsp.Succeeded) return rsp;
            var buffer = new byte[size];
            for (int pos = 0; pos < size; )
            {
                int n = d.OnReadPart(index, pos, Math.Min(blockSize, size - pos), buffer, pos);
                if (n <= 0) break;
                pos += n;
                d.OnProgress(index, pos);
            }
            var hash = SHA1.Create().ComputeHash(buffer);
            if (!hash.SequenceEqual(sha1)) return new NdUploadPartResponse { Stat = "LERR_UPLOAD_UFA_PART_CHANGED", Message = uploadId + "." + index };
            // written under a name of its own and put in place under the disk's lock: a part is whole or not there
            var part = rsp.CommitId + "." + Guid.NewGuid().ToString("N");
            Directory.CreateDirectory(Path.GetDirectoryName(part));
            File.WriteAllBytes(part, buffer);
            XDisk.Run(addr, x => {
                if (File.Exists(rsp.CommitId)) File.Delete(part); else File.Move(part, rsp.CommitId);
                return new NdResponse();
            });
            return new NdUploadPartResponse { CommitId = ToHex(hash) };
        }

        public NdResponse DownloadPart(string addr, string partId, int index, int size, int blockSize, List<Range> ranges, IDownloadPartDelegate d)
        {
            var blob = Path.Combine(addr, "blobs", partId.Substring(0, Math.Max(0, partId.LastIndexOf('.'))));
            if (!File.Exists(blob)) return new NdResponse { Stat = "LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED", Message = partId };
            using (var fs = new FileStream(blob, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
            {
                var buffer = new byte[blockSize];
                foreach (var r in ranges)
                {
                    for (int pos = (int)r.From; pos < r.To; )
                    {
                        fs.Seek((long)index * XDisk.PartSize + pos, SeekOrigin.Begin);
                        int n = fs.Read(buffer, 0, (int)Math.Min(blockSize, r.To - pos));
                        if (n <= 0) return new NdResponse { Stat = "LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED", Message = partId };
                        d.OnWritePart(index, pos, n, buffer, 0);
                        pos += n;
                        d.OnProgress(index, pos);
                    }
                }
            }
            return new NdResponse();
        }
    }

    /// <summary>Sign-in stand-in: any password opens the name's account, made at its first sign-in.</summary>
    public class AuthApi : XApi
    {
        public AuthApi(XContext context) : base(context)
        {
        }

        public NdLoginResponse NameLogin(string name, string password)
        {
            return Run(d => {
                if (!d.Users.Contains(name)) d.Users.Add(name);
                return new NdLoginResponse { Token = name };
            });
        }
    }

    public class UserApi : XApi
    {
        public UserApi(XContext context) : base(context)
        {
        }

        public NdGetUserInfoResponse GetUserInfo()
        {
            return Run(d => {
                int i = d.Users.IndexOf(Context.Token);
                if (i < 0) throw new XDisk.Failure("ERR_AUTH_TOKEN_INVALID", Context.Token);
                return new NdGetUserInfoResponse { Uid = i + 1, NickName = Context.Token };
            });
        }
    }
}
