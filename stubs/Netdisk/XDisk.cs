// Stand-in for the cloud disk's server: the disk kept in a folder on this machine, disk.json
// (items by space id, uploads, users), blobs/<stor> (contents) and parts/<part SHA-1> (parts sent).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using Newtonsoft.Json;
using Nano.Xapi.Netdisk.Api;
using Nano.Xapi.Netdisk.Model;
using Nano.Xapi.Netdisk.Protocal;
using Item = Nano.Xapi.Netdisk.Model.NdFsListResponse.Item;

namespace Nano.Xapi
{
    public class XDisk
    {
        public const int PartSize = 8388608;
        static readonly object Lock = new object();

        public long NextId = 1;
        public long Clock;
        public Dictionary<long, List<Item>> Spaces = new Dictionary<long, List<Item>>();
        public Dictionary<string, List<NdRequestUploadPartInfo>> Uploads = new Dictionary<string, List<NdRequestUploadPartInfo>>();
        public List<string> Users = new List<string>();

        [JsonIgnore]
        public string Root;

        /// <summary>
        /// Loads the disk under root, runs op and saves the disk; a failure of op is its reply's
        /// Stat and leaves the disk as it was. One run at a time: the lock holds off this process's
        /// threads, a lock on disk.lock the other processes.
        /// </summary>
        public static T Run<T>(string root, Func<XDisk, T> op) where T : NdResponse, new()
        {
            lock (Lock)
            {
                Directory.CreateDirectory(root);
                using (var held = new FileStream(Path.Combine(root, "disk.lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite))
                {
                    while (!TryLock(held)) System.Threading.Thread.Sleep(10);
                    var file = Path.Combine(root, "disk.json");
                    var disk = File.Exists(file) ? JsonConvert.DeserializeObject<XDisk>(File.ReadAllText(file)) : new XDisk();
                    disk.Root = root;
                    try
                    {
                        var rsp = op(disk);
                        // written beside and renamed over, so another process never reads it half-written
                        File.WriteAllText(file + ".new", JsonConvert.SerializeObject(disk));
                        if (File.Exists(file)) File.Replace(file + ".new", file, null); else File.Move(file + ".new", file);
                        return rsp;
                    }
                    catch (Failure e)
                    {
                        return new T { Stat = e.Stat, Message = e.Message };
                    }
                }
            }
        }

        static bool TryLock(FileStream fs)
        {
            try
            {
                fs.Lock(0, 1);
                return true;
            }
            catch (IOException)
            {
                return false;
            }
        }

        public class Failure : Exception
        {
            public string Stat { get; }

            public Failure(string stat, string message) : base(message)
            {
                Stat = stat;
            }
        }

        public static long Now { get { return (DateTime.UtcNow.Ticks - 621355968000000000L) / 10000; } }

        public static string Norm(string path)
        {
            return "/" + (path ?? "").Replace('\\', '/').Trim('/');
        }

        static bool IsUnder(string path, string dir)
        {
            return string.Equals(path, dir, StringComparison.OrdinalIgnoreCase)
                || path.StartsWith(dir == "/" ? "/" : dir + "/", StringComparison.OrdinalIgnoreCase);
        }

        public List<Item> Space(long id)
        {
            List<Item> items;
            if (!Spaces.TryGetValue(id, out items))
            {
                Spaces[id] = items = new List<Item> { new Item { Fid = NextId++, Name = "", Path = "/", Attr = 0x10, Rights = -1, CTime = Now, MTime = Now, ATime = Now } };
                Touch(id, items[0]);
            }
            return items;
        }

        public Item Find(long space, string path)
        {
            path = Norm(path);
            return Space(space).FirstOrDefault(x => string.Equals(x.Path, path, StringComparison.OrdinalIgnoreCase));
        }

        public Item Get(long space, string path)
        {
            var it = Find(space, path);
            if (it == null) throw new Failure("ERR_FILE_NOT_FOUND", path);
            return it;
        }

        /// <summary>
        /// A change gives the item a new server time, which every folder above it takes as the
        /// time of its tree.
        /// </summary>
        void Touch(long space, Item it)
        {
            Clock = Math.Max(Clock + 1, Now);
            it.SMTime = Clock;
            for (var p = it; p != null; p = Space(space).FirstOrDefault(x => x.Fid == p.ParentId && x != p))
                p.RSMTime = Clock;
        }

        public List<Item> List(long space, string path, int pIndex, int pSize)
        {
            var dir = Get(space, path);
            var items = Space(space).Where(x => x.ParentId == dir.Fid && x != dir).OrderBy(x => x.Name);
            return (pSize > 0 ? items.Skip(pIndex * pSize).Take(pSize) : items).ToList();
        }

        /// <summary>Makes the folder and any missing folder above it; an existing folder is kept.</summary>
        public Item Mkdir(long space, string path)
        {
            path = Norm(path);
            var it = Find(space, path);
            if (it != null && (it.Attr & 0x10) == 0) throw new Failure("ERR_FILE_EXISTS", path);
            return it ?? Add(space, Mkdir(space, path.Substring(0, path.LastIndexOf('/'))), path, 0x10, null, 0, Now, Now);
        }

        Item Add(long space, Item parent, string path, int attr, string stor, long size, long ctime, long mtime)
        {
            var it = new Item { Fid = NextId++, ParentId = parent.Fid, Path = path, Name = path.Substring(path.LastIndexOf('/') + 1), Rights = -1, ATime = Now };
            Space(space).Add(it);
            return Set(space, it, attr, stor, size, ctime, mtime);
        }

        Item Set(long space, Item it, int attr, string stor, long size, long ctime, long mtime)
        {
            it.Attr = attr;
            it.Stor = stor;
            it.Size = size;
            it.CTime = ctime;
            it.MTime = mtime;
            Touch(space, it);
            return it;
        }

        /// <summary>Puts stored content at path, over an existing file if overwrite is set.</summary>
        public Item Put(long space, string path, bool overwrite, bool isCreateDir, string stor, long size, long ctime, long mtime)
        {
            path = Norm(path);
            var ppath = path.Substring(0, path.LastIndexOf('/'));
            var parent = isCreateDir ? Mkdir(space, ppath) : Get(space, ppath);
            if ((parent.Attr & 0x10) == 0) throw new Failure("ERR_FILE_NOT_FOUND", ppath);
            var it = Find(space, path);
            if (it == null)
                return Add(space, parent, path, 0x20, stor, size, ctime, mtime);
            if (!overwrite || (it.Attr & 0x10) != 0) throw new Failure("ERR_FILE_EXISTS", path);
            return Set(space, it, it.Attr, stor, size, ctime, mtime);
        }

        public void Remove(long space, string path)
        {
            var it = Get(space, path);
            if (it.Path == "/") throw new Failure("ERR_ACCESS_PROTOCOL_DENIED", path);
            Space(space).RemoveAll(x => IsUnder(x.Path, it.Path));
            Touch(space, Get(space, it.Path.Substring(0, it.Path.LastIndexOf('/'))));
        }

        /// <summary>
        /// Moves an item with all below it; an existing destination is replaced unless keep is set.
        /// </summary>
        public void Rename(long sspace, string src, long dspace, string dst, bool keep)
        {
            var it = Get(sspace, src);
            dst = Norm(dst);
            var parent = Get(dspace, dst.Substring(0, dst.LastIndexOf('/')));
            if (it.Path == "/" || IsUnder(dst, it.Path)) throw new Failure("ERR_ACCESS_PROTOCOL_DENIED", dst);
            if (Find(dspace, dst) != null)
            {
                if (keep) throw new Failure("ERR_FILE_EXISTS", dst);
                Remove(dspace, dst);
            }
            var moved = Space(sspace).Where(x => IsUnder(x.Path, it.Path)).ToList();
            Space(sspace).RemoveAll(moved.Contains);
            Touch(sspace, Get(sspace, it.Path.Substring(0, it.Path.LastIndexOf('/'))));
            foreach (var x in moved)
                x.Path = dst + x.Path.Substring(it.Path.Length);
            Space(dspace).AddRange(moved);
            it.Name = dst.Substring(dst.LastIndexOf('/') + 1);
            it.ParentId = parent.Fid;
            Touch(dspace, it);
        }

        public string BlobPath(string stor)
        {
            return Path.Combine(Root, "blobs", stor);
        }

        public string PartPath(string commitId)
        {
            return Path.Combine(Root, "parts", commitId);
        }

        /// <summary>
        /// The content id of parts: one part gives its SHA-1 and 4-byte length, several give the
        /// SHA-1 of that list and the last 7 bytes of the total length, no part is an empty file.
        /// </summary>
        public static string Stor(List<NdRequestUploadPartInfo> parts)
        {
            var ms = new MemoryStream();
            foreach (var p in parts.Count == 0 ? new List<NdRequestUploadPartInfo> { new NdRequestUploadPartInfo { Sha1 = XUfa.EMPTY } } : parts)
            {
                ms.Write(p.Sha1, 0, p.Sha1.Length);
                ms.Write(BitConverter.GetBytes(p.Size).Reverse().ToArray(), 0, 4);
            }
            if (parts.Count > 1)
            {
                var hash = SHA1.Create().ComputeHash(ms.ToArray());
                ms = new MemoryStream();
                ms.Write(hash, 0, hash.Length);
                ms.Write(BitConverter.GetBytes(parts.Sum(x => (long)x.Size)).Reverse().ToArray(), 1, 7);
            }
            return Convert.ToBase64String(ms.ToArray()).Replace('+', '-').Replace('/', '_').TrimEnd('=');
        }

        /// <summary>
        /// Asks to upload content to path: content the disk already holds is put there at once
        /// (Existed), else an upload id is given for its parts.
        /// </summary>
        public NdRequestUploadResponse RequestUpload(long space, string path, bool overwrite, bool isCreateDir, long ctime, long mtime, List<NdRequestUploadPartInfo> parts)
        {
            var stor = Stor(parts);
            if (File.Exists(BlobPath(stor)))
                return new NdRequestUploadResponse { Existed = true, Item = Put(space, path, overwrite, isCreateDir, stor, parts.Sum(x => (long)x.Size), ctime, mtime) };
            var id = Guid.NewGuid().ToString("N");
            Uploads[id] = parts;
            return new NdRequestUploadResponse { UploadId = id, Nodes = new List<NdRequestUploadResponse.Node> { new NdRequestUploadResponse.Node { Addr = Root } } };
        }

        /// <summary>Joins the uploaded parts into the content and puts it at path.</summary>
        public Item CommitUpload(long space, string path, bool overwrite, bool isCreateDir, string uploadId, long ctime, long mtime, IEnumerable<string> commitIds)
        {
            List<NdRequestUploadPartInfo> parts;
            if (!Uploads.TryGetValue(uploadId ?? "", out parts)) throw new Failure("LERR_UPLOAD_UFA_UPLOADID_EXPIRED", uploadId);
            var ids = commitIds.ToList();
            var stor = Stor(parts);
            var blob = BlobPath(stor);
            Directory.CreateDirectory(Path.GetDirectoryName(blob));
            using (var o = new FileStream(blob + ".tmp", FileMode.Create))
            {
                for (int i = 0; i < parts.Count; ++i)
                {
                    if (i >= ids.Count || ids[i] != XUfaApi.ToHex(parts[i].Sha1) || !File.Exists(PartPath(ids[i])))
                        throw new Failure("LERR_UPLOAD_UFA_PART_MISSING", uploadId + "." + i);
                    using (var p = File.OpenRead(PartPath(ids[i]))) p.CopyTo(o);
                }
            }
            if (File.Exists(blob)) File.Delete(blob);
            File.Move(blob + ".tmp", blob);
            Uploads.Remove(uploadId);
            return Put(space, path, overwrite, isCreateDir, stor, parts.Sum(x => (long)x.Size), ctime, mtime);
        }

        /// <summary>
        /// Gives the 8 MiB parts of stored content that lie in pos..pos + length, each with its
        /// CRC-32, its id (stor.index) and the node that serves it.
        /// </summary>
        public NdRequestDownloadResponse RequestDownload(string stor, long pos, long length)
        {
            var blob = BlobPath(stor ?? "");
            if (!File.Exists(blob)) throw new Failure("ERR_FILE_NOT_FOUND", stor);
            var rsp = new NdRequestDownloadResponse();
            var buffer = new byte[PartSize];
            using (var fs = File.OpenRead(blob))
            {
                for (int index = 0; (long)index * PartSize < fs.Length; ++index)
                {
                    int n = fs.Read(buffer, 0, PartSize);
                    if ((long)index * PartSize + n <= pos || (long)index * PartSize >= pos + length) continue;
                    uint crc = 0xFFFFFFFF;
                    for (int i = 0; i < n; ++i)
                    {
                        crc ^= buffer[i];
                        for (int k = 0; k < 8; ++k) crc = (crc >> 1) ^ (0xEDB88320 & (uint)-(int)(crc & 1));
                    }
                    var node = new NdRequestDownloadResponse.Node { Access = 1, Addr = Root, Weight = 1 };
                    rsp.Parts.Add(new NdRequestDownloadResponse.Part { Crc = ~crc, Id = stor + "." + index, Size = n, Nodes = new List<NdRequestDownloadResponse.Node> { node } });
                }
            }
            return rsp;
        }
    }
}
