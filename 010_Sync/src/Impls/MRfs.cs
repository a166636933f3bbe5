/*
 * Simulates a remote file system as an in-memory tree of MRFI nodes under Root; uris are mapped to
 * paths relative to the context uri. Create and the directory helper build nodes, stamping each
 * new node with an id from Seed and a version from BaseVer. Removals and moves unlink nodes from a
 * parent or relink them under another. Each successful change writes an operation record through
 * Ctx.CreateRecord, and XError failures are returned as XResult values instead of being thrown.
 */
using Nano.Ext.Logs;
using Nano.Xapi.Netdisk.Model;
using Sync.Common;
using Sync.Engines;
using Sync.Models;
using System;
using System.Collections.Generic;

namespace Sync.Impls
{
    public class MRfs : IRfs
    {
        public SyncContext Ctx { get; }

        /// <summary>
        /// The constructor does not set Root, and every lookup and MakePath walk starts from it.
        /// </summary>
        public MRFI Root;
        /// <summary>
        /// Counter for Fid values. It is pre-incremented, so the first node created gets 1001.
        /// </summary>
        public long Seed;
        /// <summary>
        /// Counter for RSMTime and for folder times. It is also pre-incremented from 1000 and moves
        /// one step per node created.
        /// </summary>
        public long BaseVer;

        public MRfs(SyncContext ctx)
        {
            Ctx = ctx;
            Seed = 1000;
            BaseVer = 1000;
        }

        public RFileInfo GetInfo(XUri uri)
        {
            var fi = FindByUri(uri);
            // Returns null for a uri that has no node instead of failing.
            return fi?.ToInfo(uri);
        }

        public XResult CreateDirectory(XUri uri, out RFileInfo rfi, LFileInfo lfi)
        {
            try
            {
                var subPath = GetSubPath(uri);
                // Each missing level is created. Creating a directory that already exists
                // therefore returns its node and still records success.
                var fiTo = EnableDirectory(subPath);
                rfi = fiTo?.ToInfo(uri);
                Ctx.CreateRecord(uri, OpType.UpRDirectoryCreated, XResult.OK);
                Log.d("[Rfs.CreateDirectory] {0}", uri);
                return XResult.OK;
            }
            catch (Nano.Ext.Error.XError errX)
            {
                rfi = null;
                var xr = XResult.Parse(errX);
                Log.e(errX, "[Rfs.CreateDirectory] {0}", uri);
                return xr;
            }
        }

        public XResult RemoveDirectory(XUri uri)
        {
            try
            {
                var subPath = GetSubPath(uri);
                // A path with no node, or the root itself, is skipped without error, and the OK
                // record is still written.
                RemoveByPath(subPath);
                Ctx.CreateRecord(uri, OpType.UpRDirectoryDeleted, XResult.OK);
                Log.d("[Rfs.RemoveDirectory] {0}", uri);
                return XResult.OK;
            }
            catch (Nano.Ext.Error.XError errX)
            {
                var xr = XResult.Parse(errX);
                Log.e(errX, "[Rfs.RemoveDirectory] Failed: {0}", uri);
                return xr;
            }
        }

        public XResult RemoveFile(XUri uri)
        {
            try
            {
                var subPath = GetSubPath(uri);
                RemoveByPath(subPath);
                Ctx.CreateRecord(uri, OpType.UpRFileDeleted, XResult.OK);
                Log.d("[Rfs.RemoveFile] {0}", uri);
                return XResult.OK;
            }
            catch (Nano.Ext.Error.XError errX)
            {
                var xr = XResult.Parse(errX);
                Log.e(errX, "[Rfs.RemoveFile] Failed: {0}", uri);
                return xr;
            }
        }

        public XResult MoveFileTo(XUri src, out RFileInfo rfi, XUri dst)
        {
            try
            {
                // The destination's parent must already exist. The moved node keeps its Fid and is
                // renamed to the last segment of dst.
                var dstHdUri = dst.GetParent();
                var dstName = XPath.GetFileName(dst.Path);
                var fiDst = FindByUri(dstHdUri);
                G.Verify(fiDst != null, "LERR_INVALID_URI");
                var fiSrc = FindByUri(src);
                G.Verify(fiSrc != null, "LERR_INVALID_URI");
                var fiHdSrc = fiSrc.Parent;
                var srcName = fiSrc.Name;
                // Adds first and removes from the old parent second, so a failed add leaves the
                // node reachable at its source path, under its old name.
                if (fiDst.TryAddChild(dstName, fiSrc))
                {
                    fiSrc.Name = dstName;
                    fiSrc.Parent = fiDst;
                    fiHdSrc.TryRemoveChild(srcName);
                    Ctx.CreateRecord(src, OpType.UpRFileMoveTo, XResult.OK, 0, 0, dst);
                    Log.d("[Rfs.MoveFileTo] {0} => {1}", src, dst);
                    rfi = fiSrc.ToInfo(dst);
                    return XResult.OK;
                }
                else
                {
                    rfi = null;
                    // When TryAddChild declines, the tree is unchanged and an error result is
                    // returned instead of an exception being thrown.
                    return new XResult("ERROR_INTERNAL_ERROR", dst + " {0} is Existed");
                }
            }
            catch (Nano.Ext.Error.XError errX)
            {
                rfi = null;
                var xr = XResult.Parse(errX);
                Log.e(errX, "[Rfs.MoveFileTo] Failed: {0} => {1}", src, dst);
                return xr;
            }
        }

        public IEnumerable<RFileInfo> Select(RFileInfo lfi, Predicate<RFileInfo> pre)
        {
            var uri = lfi.Uri;
            var fi0 = FindByUri(uri);
            // Because Select is an iterator, this check runs on the first MoveNext, not when
            // Select is called.
            G.Verify(fi0 != null, "LERR_LTR_INVALIED_DIRECTORY", L.Get("Rfs.Select Failed: {0}", uri));
            // Yields each direct child of the directory at lfi.Uri, giving each one a uri built
            // from the directory uri and the child's name.
            foreach (var kv in fi0.Items)
            {
                var fi1 = kv.Value;
                var fiUri = uri.Full(fi1.Name);
                var fi = fi1.ToInfo(fiUri);
                yield return fi;
            }
            yield break;
        }

        public IEnumerable<RFileInfo> List(RFileInfo rfi)
        {
            return Select(rfi, Ctx.FilterRfi);
        }

        public MRFI Create(XUri uri, int attr, long rights, long size, byte seed, long atime, long mtime, long ctime)
        {
            var name = XPath.GetFileName(uri.Path);
            var udHd = uri.GetParent();
            // Parent folders are created as needed, so a file can be created at a uri whose
            // folders do not exist yet.
            var subPath = GetSubPath(udHd);
            var fthd = EnableDirectory(subPath);
            var fi = new MRFI
            {
                Parent = fthd,
                Attr = attr, Rights = rights,
                Size = size, Seed = seed,
                ATime = atime, MTime = mtime, CTime = ctime, Name = name,
            };
            // Folders created by EnableDirectory take counter values first. For example, on fresh
            // counters with only folder a missing, creating a/f gives folder a Fid 1001 and the
            // file Fid 1002.
            fi.Fid = ++Seed;
            fi.RSMTime = ++BaseVer;
            fthd.TryAddChild(fi.Name, fi);
            return fi;
        }

        internal MRFI FindByUri(XUri uri)
        {
            var subPath = GetSubPath(uri);
            return FindByPath(subPath);
        }

        private MRFI FindByPath(string subPath)
        {
            return XTree.GetNode(Root, subPath, (p, n) => {
                return p.GetChild(n);
            });
        }

        private void RemoveByPath(string subPath)
        {
            var fi = FindByPath(subPath);
            // The root has no parent, so it is never removed here.
            if (fi == null || fi.Parent == null) return;
            var fiHd = fi.Parent;
            fiHd.TryRemoveChild(fi.Name);
        }

        private MRFI EnableDirectory(string subPath)
        {
            // MakePath calls the lambda once per path segment with the parent node and the segment
            // name. Missing levels become directory nodes with Attr 16 and Rights -1.
            var fi = XTree.MakePath(Root, subPath, (pi, cn) => {
                var ci = pi.GetChild(cn);
                if (ci == null)
                {
                    ci = new MRFI
                    {
                        Parent = pi,
                        Name = cn, Attr = 16,
                        Fid = ++Seed, Rights = -1, Size = 0, Stor = "",
                    };
                    // All four stamps share a single BaseVer value, so each new folder consumes
                    // one version step.
                    ci.RSMTime = ci.ATime = ci.CTime = ci.MTime = ++BaseVer;
                    pi.TryAddChild(cn, ci);
                }
                return ci;
            });
            return fi;
        }

        private string GetSubPath(XUri uri)
        {
            var uri0 = Ctx.Uri;
            // Only checks that the context path appears somewhere in uri.Path. XPath.SubPath then
            // strips it to give the path under Root.
            G.Assert(uri.Path.IndexOf(uri0.Path) >= 0);
            var subPath = XPath.SubPath(uri.Path, uri0.Path);
            return subPath;
        }

        private XUri MakeFullUri(string subPath)
        {
            return Ctx.Uri.Full(subPath);
        }
    }
}
