/*
 * Wraps an XAgent so that each path-based file operation goes to one of two backends, chosen once
 * when the agent is built. When the agent's context is pathable, calls go to Api.file and pass the
 * whole XUri as one string. Otherwise they go to Api.fs, which takes the URI's Id, cast to int,
 * and its Path as separate arguments. Each public method keeps one signature for both backends, so
 * callers never branch on the API kind themselves. The file also declares the StorageType enum in
 * the Sync.Transport namespace.
 */
using System;
using System.Collections.Generic;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;

namespace Sync.Common
{
    public class XFsAgent
    {
        private XAgent Api { get; }
        public bool IsNewApi { get; }

        public XFsAgent(XAgent api)
        {
            Api = api;
            // The null check keeps construction from reading Context on a null agent. Pathable is
            // read only here, so the chosen backend stays fixed for this instance's lifetime.
            IsNewApi = api != null && Api.Context.Pathable;
        }

        public NdFsListResponse ListByPath(XUri uri, int pIndex = 0, int pSize = 0)
        {
            if (IsNewApi)
                return Api.file.ListByPath(uri.ToString(), pIndex, pSize);
            // The older API has no single URI string, so the id and path go in as separate
            // arguments, with the id narrowed to int.
            return Api.fs.ListByPath((int)uri.Id, uri.Path, pIndex, pSize);
        }

        public NdFsInfoResponse InfoByPath(XUri uri)
        {
            if (IsNewApi)
                return Api.file.FileInfoByPath(uri.ToString());
            return Api.fs.InfoByPath((int)uri.Id, uri.Path);
        }

        public NdResponse MkdirByPath(XUri uri)
        {
            if (IsNewApi)
                return Api.file.MkdirByPath(uri.ToString());
            return Api.fs.MkdirByPath((int)uri.Id, uri.Path);
        }

        /// <summary>
        /// keep and preid go unchanged to either backend. preid is -1 when the caller gives none.
        /// </summary>
        public NdResponse RenameByPath(XUri src, XUri dst, bool keep, long preid = -1)
        {
            if (IsNewApi)
                return Api.file.RenameByPath(src.ToString(), dst.ToString(), keep, preid);
            return Api.fs.RenameByPath((int)src.Id, src.Path, (int)dst.Id, dst.Path, keep, preid);
        }

        public NdResponse RmByPath(XUri uri)
        {
            if (IsNewApi)
            {
                // The new API removes a list of paths, so the single URI goes into a one-element
                // list. The old API takes one id and path directly.
                var paths = new List<String> { uri.ToString() };
                return Api.file.RmByPath(paths);
            }
            return Api.fs.RmByPath((int)uri.Id, uri.Path);
        }

        public NdRequestUploadResponse RequestUploadByPath(XUri uri, bool overwrite, bool isCreateDir, long size, long ctime, long mtime, List<NdRequestUploadPartInfo> parts)
        {
            // Both backends also get a fixed trailing false that this wrapper never exposes to
            // callers.
            if (IsNewApi)
                return Api.file.RequestUploadByPath(uri.ToString(), overwrite, isCreateDir, size, ctime, mtime, parts, false);
            return Api.fs.RequestUploadByPath((int)uri.Id, uri.Path, overwrite, isCreateDir, size, ctime, mtime, parts, false);
        }

        /// <summary>
        /// Takes the same arguments as RequestUploadByPath, plus an uploadId and the commit ids.
        /// Both go to either backend as given, along with the same fixed trailing false.
        /// </summary>
        public NdFsInfoResponse CommitUploadByPath(XUri uri, bool overwrite, bool isCreateDir, long size, String uploadId, long ctime, long mtime, IEnumerable<String> commitIds)
        {
            if (IsNewApi)
                return Api.file.CommitUploadByPath(uri.ToString(), overwrite, isCreateDir, size, uploadId, ctime, mtime, commitIds, false);
            return Api.fs.CommitUploadByPath((int)uri.Id, uri.Path, overwrite, isCreateDir, size, uploadId, ctime, mtime, commitIds, false);
        }

        public NdRequestDownloadResponse RequestDownloadByStor(String stor, long pos,long length)
        {
            // A storage-keyed download has no URI to convert, so both backends get the same stor,
            // pos and length.
            if (IsNewApi)
                return Api.file.RequestDownloadByStor(stor, pos, length);
            return Api.fs.RequestDownloadByStor(stor, pos, length);
        }

        public NdRequestDownloadResponse RequestDownloadByPath(XUri uri, long pos, long length)
        {
            if (IsNewApi)
                return Api.file.RequestDownloadByPath(uri.ToString(), pos, length);
            return Api.fs.RequestDownloadByPath((int)uri.Id, uri.Path, pos, length);
        }
    }
}

namespace Sync.Transport
{
    /// <summary>
    /// Two storage kinds: Reifs is 0 and Ufa is 1.
    /// </summary>
    public enum StorageType
    {
        Reifs,
        Ufa
    }
}
